' Sends network and routing settings to a device and records them in the quadalin.Devices table
' for the configuration form. Device traffic goes through Send_DomCom, which takes its payload
' from domcom5e only after Set_DataAddr and Set_DataHexBuf have been called. In UDP mode that
' traffic uses the shared xsock5 socket, which these routines close when they are done. Each
' database writer first reads the stored column with Get_Field and returns early when it already
' matches; otherwise it builds an update with an audit comment for SQL_ExecUpdateStatement.
' cmdChangeIP_Click ties the parts together: it asks for new addresses, rewrites the device's
' online config, saves through Save_IPData and then sends the "RD" online command.
Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form

#Region "Vom Windows-Formular-Designer generierter Code "

#End Region


    ''' <summary>
    ''' Runs two read-compare-write passes over routing records. The first covers the device's own
    ''' record at index 1, read with "L2*". The second covers the record found for DallevexPara,
    ''' located by Search_DeviceRoutingInfo. A record is rewritten with "K2*" only when its
    ''' interface byte or its interface data differ from the expected value. Returns True only when
    ''' both passes finish; each written change is appended to ConfigMsg.
    ''' </summary>
    Private Function SetDevice_ConfigSyncDataDevice(ByVal DallevexPara As String, ByRef ConfigMsg As String, ByRef NewInitRequired As Boolean) As Boolean
        On Error GoTo Err_

        Dim tmsg As String
        Dim h1 As String
        Dim h2 As String
        Dim DevIP As String
        Dim DevSock As String
        Dim hx As String
        Dim FI As String
        Dim FCh As String
        Dim j As Integer
        Dim Found As Boolean

        h1 = ""

        If IsRFIPConfig = True Then
            FI = "RF:"
            hx = ""
            DevIP = ""
            DevSock = ""
        Else
            FI = "UDP:"
            If (DHCP_Enabled = True) Then
                DevIP = device.IP_Adresse
            Else
                DevIP = IPDevice.IP_Addr
            End If
            DevSock = CStr(UDP_DevicePort)
            ' The host-to-device prefix exists only in UDP mode, where it is put in front of every
            ' log line; in RF mode hx stays empty.
            hx = LocalHostIP & " -> " & DevIP & ":" & DevSock & " - "
            wsock.xClose()
            ' xsock5 is rebound only when its local port differs from the device port. LABEL_Exit
            ' resets the port to 0, so the next call rebinds it.
            If xsock5.LocalBindPort <> UDP_DevicePort Then
                CloseSock5(xsock5, True)
                xsock5.LocalBindPort = UDP_DevicePort
            End If
        End If

        FCh = ""

        ' Inserts a dot after the first two characters and keeps at most eight more, e.g.
        ' "0112345678" becomes "01.12345678", the form passed to Search_DeviceRoutingInfo below.
        DallevexPara = Mid$(DallevexPara, 1, 2) & "." & Mid$(DallevexPara, 3, 8)

        ' - SyncDataDevice
        tmsg = using2S("(# Get <#> 'ServiceMaster' routing info)", FI, DeviceDesc)
        tmsg = hx & tmsg
        AddList(tmsg, False)

        Dim Cmd As String = "L2*"
        Dim Para As String = hex0(1, 2)

        ' Para is hex text. Its byte count is half its length, as the later Set_DataAddr calls
        ' compute with Len(Para) \ 2.
        domcom5e.Set_DataAddr(1, -1)
        domcom5e.Set_DataHexBuf(Para)
        If Send_DomCom(DevIP, DevSock, DeviceTyp, DeviceSNr, DeviceDesc, Cmd, -2, 2, False, FCh) = False Then
            tmsg = "ERROR " & Format2(tmsg, FCh)
            AddList(tmsg, True)
            GoTo LABEL_Exit
        End If

        ' The reply is parsed at fixed hex offsets. Fields 0 to 2 take 2, 8 and 64 characters.
        ' Field 3 is chars 75–82 passed through HexStringHiLo and then read as an integer. Fields
        ' 4 to 8 are single bytes at 83–92, field 9 is the 12-character interface data at 93–104,
        ' and field 10 is 105–168. Fields 11 and 12 come from 169 and 177, so the record needs at
        ' least 184 characters.
        RTI_3(0) = Mid$(FCh, 1, 2)
        RTI_3(1) = Mid$(FCh, 3, 8)
        RTI_3(2) = Mid$(FCh, 11, 64)
        RTI_3(3) = CStr(valHexStrI(HexStringHiLo(Mid(FCh, 75, 8))))
        RTI_3(4) = Mid$(FCh, 83, 2)
        RTI_3(5) = Mid$(FCh, 85, 2)
        RTI_3(6) = Mid$(FCh, 87, 2)
        RTI_3(7) = Mid$(FCh, 89, 2)
        RTI_3(8) = Mid$(FCh, 91, 2)
        RTI_3(9) = Mid$(FCh, 93, 12)
        RTI_3(10) = Mid$(FCh, 105, 64)
        RTI_3(11) = HexStringHiLo(Mid$(FCh, 169, 8)) ' $CurChannel$
        RTI_3(12) = HexStringHiLo(Mid$(FCh, 177, 8)) ' $NrOfPrgMax$
        If DO_DEBUGMODE = True Then
            tmsg = ">>>> " + using2S("ServiceMaster=#.#", RTI_3(0), RTI_3(1)) + " / "
            tmsg = tmsg + using1S("Crypto/Signature/Nonce=#", RTI_3(4) & "/" & RTI_3(5) & "//" & RTI_3(6)) + " / "
            tmsg = tmsg + "Interface(Data)=" & RTI_3(8) & " (" & RTI_3(9) & ")"
            AddList(tmsg, False)
        End If
        With IPDevice
            tmsg = .Typ.Value
            tmsg = .SerienNr.Value
        End With
        ' Builds the expected 12-character interface data: the channel from str0, "00", serial
        ' chars 7–8, serial chars 5–6, then "0000". With a channel string "03" and serial
        ' "12345678" the result is "030078560000".
        h1 = str0(RF_OnlineChannel, 2) & "00" & Mid$(tmsg, 7, 2) & Mid$(tmsg, 5, 2) & "0000"


        ' When the stored values already match, nothing is sent and the pass only logs LG(9).
        If (RTI_3(8) = "00") And (RTI_3(9) = h1) Then
            tmsg = using1S("Interface=#", RTI_3(8)) + " / " + using1S("InterfaceData=#", RTI_3(9)) & " -> " & LG(9)
            AddList(tmsg, False)
        Else
            tmsg = using2S("(# Set <#> InterfaceData)", FI, DeviceDesc)
            tmsg = hx & tmsg
            AddList(tmsg, False)
            Cmd = "K2*"

            ' The Mid$ statement overwrites in place without changing the length. Only the
            ' interface byte and interface data are replaced, so every other field read from the
            ' device goes back unchanged.
            Mid$(FCh, 91, 2) = "00"
            Mid$(FCh, 93, 12) = h1

            ' The write payload is the record index (1 here) followed by the whole patched record.
            Para = hex0(1, 2) + FCh
            domcom5e.Set_DataAddr(CByte(Len(Para) \ 2), -1)
            domcom5e.Set_DataHexBuf(Para)
            If Send_DomCom(DevIP, DevSock, DeviceTyp, DeviceSNr, DeviceDesc, Cmd, -2, 2, False, FCh) = False Then
                tmsg = "ERROR " & Format2(tmsg, FCh)
                AddList(tmsg, True)
                GoTo LABEL_Exit
            End If
            tmsg = ">>>> " + using1S("Interface=#", "00") + " / " + using1S("InterfaceData=#", h1)
            AddList(tmsg, False)
            ConfigMsg = AddByVbCrLf(ConfigMsg, tmsg)
        End If

        AddList(StringS("-", 150), False)


        tmsg = using2S("(# Get <#> ACM-RFNM routing info)", FI, DeviceDesc)
        tmsg = hx & tmsg
        AddList(tmsg, False)

        h2 = ""
        ' A False return leaves the function without a log line here. Found = False is logged as
        ' an error. In both cases the result stays False.
        If Search_DeviceRoutingInfo(DeviceTyp, DeviceSNr, DallevexPara, 4, j, Found, h2) = True Then
            If Found = True Then
                If DO_DEBUGMODE = True Then
                    tmsg = using2S("Routing entry ACM-RFNM: # found on index: #", DallevexPara, CStr(j))
                    AddList(tmsg, False)
                End If
            Else
                FCh = using1S("Routing entry ACM-RFNM: # not found.!", DallevexPara)
                tmsg = "ERROR " & Format2(tmsg, FCh)
                AddList(tmsg, True)
                GoTo LABEL_Exit
            End If
        Else
            GoTo LABEL_Exit
        End If

        RTI_4(0) = Mid$(h2, 1, 2)
        RTI_4(1) = Mid$(h2, 3, 8)
        RTI_4(2) = Mid$(h2, 11, 64)
        RTI_4(3) = CStr(valHexStrI(HexStringHiLo(Mid(h2, 75, 8))))
        RTI_4(4) = Mid$(h2, 83, 2)
        RTI_4(5) = Mid$(h2, 85, 2)
        RTI_4(6) = Mid$(h2, 87, 2)
        RTI_4(7) = Mid$(h2, 89, 2)
        RTI_4(8) = Mid$(h2, 91, 2)
        RTI_4(9) = Mid$(h2, 93, 12)
        RTI_4(10) = Mid$(h2, 105, 64)
        RTI_4(11) = HexStringHiLo(Mid$(h2, 169, 8)) ' $CurChannel$
        RTI_4(12) = HexStringHiLo(Mid$(h2, 177, 8)) ' $NrOfPrgMax$
        If DO_DEBUGMODE = True Then
            tmsg = ">>>> " + using2S("Device=#.#", RTI_4(0), RTI_4(1)) + " / "
            tmsg = tmsg + using1S("Crypto/Signature/Nonce=#", RTI_4(4) & "/" & RTI_4(5) & "//" & RTI_4(6)) + " / "
            tmsg = tmsg + "Interface(Data)=" & RTI_4(8) & " (" & RTI_4(9) & ")"
            AddList(tmsg, False)
        End If
        ' Same construction as the first pass, but the two bytes come from chars 9–10 and 7–8 of
        ' AcmRFNM_TypSNr.
        h1 = str0(RF_OnlineChannel, 2) & "00" & Mid$(AcmRFNM_TypSNr, 9, 2) & Mid$(AcmRFNM_TypSNr, 7, 2) & "0000"

        If (RTI_4(8) = "00") And (RTI_4(9) = h1) Then
            tmsg = using1S("Interface=#", RTI_4(8)) + " / " + using1S("InterfaceData=#", RTI_4(9)) & " -> " & LG(9)
            AddList(tmsg, False)
        Else
            tmsg = using2S("(# Set <#> InterfaceData)", FI, DeviceDesc)
            tmsg = hx & tmsg
            AddList(tmsg, False)
            Cmd = "K2*"

            Mid$(h2, 91, 2) = "00"
            Mid$(h2, 93, 12) = h1

            ' Writes back at index j, the index where Search_DeviceRoutingInfo found the entry.
            Para = hex0(j, 2) + h2
            domcom5e.Set_DataAddr(CByte(Len(Para) \ 2), -1)
            domcom5e.Set_DataHexBuf(Para)
            If Send_DomCom(DevIP, DevSock, DeviceTyp, DeviceSNr, DeviceDesc, Cmd, -2, 2, False, FCh) = False Then
                tmsg = "ERROR " & Format2(tmsg, FCh)
                AddList(tmsg, True)
                GoTo LABEL_Exit
            End If
            tmsg = ">>>> " + using1S("Interface=#", "00") + " / " + using1S("InterfaceData=#", h1)
            AddList(tmsg, False)
            ConfigMsg = AddByVbCrLf(ConfigMsg, tmsg)
        End If

        AddList(StringS("-", 150), False)
        AddList(StringS("-", 150), False)

        ' Reached only when neither pass jumped to LABEL_Exit.
        SetDevice_ConfigSyncDataDevice = True

LABEL_Exit:
        ' In RF mode no socket was opened here, so the exit leaves sockets alone. In UDP mode
        ' xsock5 is closed and unbound on every path, including errors.
        If IsRFIPConfig = True Then
            Exit Function
        End If

        CloseSock5(xsock5, True)
        xsock5.LocalBindPort = 0

        Exit Function

Err_:
        ' Any runtime error is shown through Display_ErrMsg and resumed at LABEL_Exit, so the
        ' function returns False and the socket cleanup still runs.
        Display_ErrMsg(Err(), Me.Name, "SetDevice_ConfigSyncDataDevice", "", False)
        Resume LABEL_Exit

    End Function


    ''' <summary>
    ''' Stores type plus serial in DX_C3 for this DeviceNr and commits immediately, with an empty
    ''' audit comment. Returns False when the row is missing or the update fails.
    ''' </summary>
    Private Function WriteIPDevice_TypSNr() As Boolean

        Dim tmsg As String
        Dim sql As String
        Dim WHR As String

        Dim FO As String
        Dim NF As Boolean

        WriteIPDevice_TypSNr = False

        tmsg = IPDevice.Typ.Value
        tmsg = tmsg & IPDevice.SerienNr.Value
        WHR = "where DeviceNr=" & device.DeviceNr
        FO = Get_Field("quadalin.Devices", "DX_C3", WHR, NF, False)
        If NF = True Then GoTo LABEL_Exit

        ' Only the first 10 characters are compared, so a key stored after type and serial does
        ' not force a rewrite. On a match DallevexPara is not touched.
        If FO.Length >= 10 Then
            If Mid$(FO, 1, 10) = tmsg Then
                Return True
            End If
        End If

        sql = using1S("update # set ", "quadalin.Devices")
        sql = sql & "DX_C3=" & AddHk(tmsg)
        sql = sql & " " & WHR

        Dim Erg As Boolean = SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, "", sql, 0, NF, "", -1, True)
        If Erg = False Then GoTo LABEL_Exit

        ' DallevexPara is updated only after the update succeeds.
        device.DallevexPara = tmsg
        Return True

LABEL_Exit:

    End Function

    ''' <summary>
    ''' Stores type plus serial, plus a shared key when one is given, in DX_C3, and the current
    ''' build id in DX_I3. The commit is left to DoCommit so the caller can group this with other
    ''' updates.
    ''' </summary>
    Private Function WriteIPDevice_TypSNr(ByVal DoCommit As Boolean, Optional ByVal RFNM_SharedKey As String = "") As Boolean

        Dim tmsg As String
        Dim sql As String
        Dim WHR As String

        Dim FO As String
        Dim NF As Boolean
        Dim Same As Boolean

        WriteIPDevice_TypSNr = False

        tmsg = IPDevice.Typ.Value
        tmsg = tmsg & IPDevice.SerienNr.Value
        ' Only a key of exactly 64 characters is appended; any other length, including empty,
        ' stores type and serial alone.
        If RFNM_SharedKey.Length = 64 Then
            tmsg = tmsg & RFNM_SharedKey
        End If

        ' Because DX_I3 is compared as well, a different build id forces a rewrite even when DX_C3
        ' already holds the same string.
        Dim Build_Id As Integer = Build_LabelNrI()

        WHR = "where DeviceNr=" & device.DeviceNr

        FO = Get_Field("quadalin.Devices", "DX_I3", WHR, NF, False)
        If NF = True Then GoTo LABEL_Exit
        ' The write is skipped only when both the stored build id and the stored string match, and
        ' DallevexPara is still refreshed in that case.
        Same = (FO = CStr(Build_Id))

        If Same = True Then
            FO = Get_Field("quadalin.Devices", "DX_C3", WHR, NF, False)
            If NF = True Then GoTo LABEL_Exit
            ' The whole string is compared, key included, so a changed key also triggers the
            ' write.
            Same = (FO = tmsg)
        End If

        If Same = True Then
            device.DallevexPara = tmsg
            Return True
        End If


        sql = using1S("update # set ", "quadalin.Devices")
        sql = sql & "DX_I3=" & Build_Id & ","
        sql = sql & "DX_C3=" & AddHk(tmsg)
        sql = sql & " " & WHR

        Dim cmt As String
        ' The audit comment names the device and IP address. It adds the type and serial only when
        ' a key was given and ACM-RFNM is assigned.
        cmt = LeserName50(device.DeviceNr, device.LeserNr, DeviceDesc, DeviceTyp) & " : "
        cmt = AddByComma(cmt, using1S(LG(185), device.IP_Adresse))
        If RFNM_SharedKey.Length = 64 Then
            If AcmRFNM_Assigned = True Then
                cmt = AddByComma(cmt, using1S(LG(1313), IPDevice.Typ.Value & "." & IPDevice.SerienNr.Value))
                cmt = RenameIfRFOrITTNM(DeviceTyp2, cmt)
            End If
        End If

        Dim Erg As Boolean = SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, cmt, sql, 0, NF, bediener, device.DeviceMndt, DoCommit)
        If Erg = False Then GoTo LABEL_Exit

        device.DallevexPara = tmsg

        ' The button caption changes only when this call committed the change itself.
        If DoCommit = True Then
            cmdConfig.Text = LG(1304) & " ..."
        End If

        Return True

LABEL_Exit:

    End Function


    ''' <summary>
    ''' Stores the 24-character CPU id and the 64-character key together as one 88-character value
    ''' in DX_C1. Any other length returns False without touching the database. The audit comment
    ''' names the key without its value.
    ''' </summary>
    Private Function Write_CPUidAndSharedKey(ByVal CPU_ID As String, ByVal SharedKey64 As String, ByVal DoCommit As Boolean) As Boolean

        Dim sql As String
        Dim cmt As String
        Dim WHR As String
        Dim FO As String
        Dim NF As Boolean

        If CPU_ID.Length <> 24 Then Return False
        If SharedKey64.Length <> 64 Then Return False

        WHR = "where DeviceNr=" & device.DeviceNr
        FO = Get_Field("quadalin.Devices", "DX_C1", WHR, NF, False)
        If NF = True Then GoTo LABEL_Exit

        ' An identical stored value counts as success without an update.
        If FO = CPU_ID & SharedKey64 Then Return True

        sql = using1S("update # set ", "quadalin.Devices")
        sql = sql & "DX_C1=" & AddHk(CPU_ID & SharedKey64)
        sql = sql & " " & WHR
        cmt = LeserName50(device.DeviceNr, device.LeserNr, DeviceDesc, DeviceTyp) & " : "
        cmt = AddByComma(cmt, "Protector SharedKey=...")
        Dim Erg As Boolean = SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, cmt, sql, 0, NF, bediener, device.DeviceMndt, DoCommit)
        If Erg = False Then GoTo LABEL_Exit

        Return True

LABEL_Exit:

    End Function

    ''' <summary>
    ''' Writes the changed IP address, mask and gateway to the device row and also mirrors them into
    ''' deviceF's text boxes. Returns the result of the committed update, or False when the row is
    ''' not found.
    ''' </summary>
    Private Function Save_IPData(ByVal IPAddrOld As String, ByVal IpAddrChanged As Boolean, ByVal MaskChanged As Boolean, ByVal GateChanged As Boolean) As Boolean
        Dim sql As String
        Dim cmt As String
        Dim set1 As String
        Dim set2 As String
        Dim WHR As String

        Dim ipm As Integer
        Dim ipg As Integer

        Dim FO As Boolean
        Dim NF As Boolean

        set1 = "TCP_HostAdresse"
        WHR = using1S("where DeviceNr=#", device.DeviceNr)
        ' set1 first holds the column name, then the stored host address. It is cleared again at
        ' the next step before the SET list is built.
        set1 = Get_Field("quadalin.Devices", set1, WHR, NF, False)
        If NF = True Then GoTo LABEL_Exit

        ' FO becomes True only when ACM-RFNM is assigned and the stored host equals the current or
        ' the old address. An empty stored host leaves FO False.
        If set1 <> "" Then
            If AcmRFNM_Assigned = True Then
                FO = (set1 = device.IP_Adresse)
                If FO <> True Then
                    FO = (set1 = IPAddrOld)
                End If
            End If
        End If

        set1 = ""
        cmt = DEVICE1.Get_LeserName50(device.DeviceNr)
        If IpAddrChanged = True Then
            ' Each changed field adds "column=value," to set1. The timestamp and operator parts
            ' always follow, so the list never ends in a comma.
            set1 = set1 & "TCP_HostAdresse=" & EncloseOrNull(device.IP_Adresse) & ","
            cmt = AddByComma(cmt, using1S(LG(185), device.IP_Adresse))
            deviceF.txtEdit(5).Text = device.IP_Adresse
        End If


        If MaskChanged = True Then
            ' Mask and gateway are stored as integers from IpToLong in DX_I1 and DX_I2, not as
            ' text.
            ipm = IPF.IpToLong(device.IP_SubnetMask)
            set1 = set1 & using1I("DX_I1=#,", ipm)
            cmt = AddByComma(cmt, LG(1301) & "=" & device.IP_SubnetMask)
            deviceF.txtEdit(IP_M_TXT).Text = device.IP_SubnetMask
        End If

        If GateChanged = True Then
            ipg = IPF.IpToLong(device.IP_Gateway)
            set1 = set1 & using1I("DX_I2=#,", ipg)
            cmt = AddByComma(cmt, LG(1302) & "=" & device.IP_Gateway)
            deviceF.txtEdit(16).Text = device.IP_Gateway
        End If

        set1 = set1 + "letzteaenderung_am=now(*),"
        set1 = set1 + using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))

        set2 = "quadalin.Devices"
        sql = using1S("update # ", set2)
        ' With ACM-RFNM assigned and a matching host, the update is keyed by the old host address,
        ' so every row sharing that address is changed. If the old address is IP_NONE, it falls
        ' back to this DeviceNr only.
        If (AcmRFNM_Assigned = True) And (FO = True) Then
            If IPAddrOld <> IP_NONE Then
                sql = sql + using2S("set # where TCP_HostAdresse='#'", set1, Replace(IPAddrOld, "'", "''"))
            Else
                sql = sql + using2S("set # where DeviceNr=#", set1, device.DeviceNr)
            End If
        Else
            sql = sql + using2S("set # where DeviceNr=#", set1, device.DeviceNr)
        End If

        Save_IPData = SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, cmt, sql, 0, NF, bediener, device.DeviceMndt, True)

LABEL_Exit:

    End Function


#Region "BUTTONS"

    Private Sub cmdRFNM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRFNM.Click

        ' A nonzero MousePointer means a handler in this form is busy, so a second click is
        ' ignored.
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11

        cmdEsc.Enabled = False
        cmdConfig.Enabled = False
        cmdChangeIP.Enabled = False

        MsgBox1("<Under construction>", MsgBoxStyle.Information, "")

        cmdChangeIP.Enabled = True
        cmdConfig.Enabled = True
        cmdEsc.Enabled = True
        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Asks for new network settings, reads the device's online config with "J6*" and writes it
    ''' back with the new addresses. It then saves to the database, sends "RD" when the address
    ''' changed and shows a summary. Every path ends at LABEL_Exit, which closes the socket and
    ''' restores the buttons.
    ''' </summary>
    Private Sub cmdChangeIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeIP.Click
        Dim tmsg As String = ""
        Dim h1 As String
        Dim lmsg As String

        Dim TypDev As String
        Dim SNrDev As String

        Dim Ergebnis As System.Windows.Forms.DialogResult

        Dim IPA As String
        Dim IPM As String
        Dim IPG As String

        Dim FlagNewHostname As Boolean
        Dim HostnameChanged As Boolean

        Dim DevIpAddrChanged As Boolean
        Dim DevMaskChanged As Boolean
        Dim DevGateChanged As Boolean

        Dim FI As String
        Dim FO As String
        Dim DevIP As String
        Dim DevSock As String

        Dim Req As CONSTS.TReq

        Dim DevDeviceIp As String
        Dim NewDevDeviceIp As String

        Dim DoCommit As Boolean


        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11

        cmdEsc.Enabled = False
        cmdConfig.Enabled = False

        ' The type and serial used to address the device are the first 2 and the next 8 characters
        ' of DallevexPara.
        TypDev = Mid$(device.DallevexPara, 1, 2)
        SNrDev = Mid$(device.DallevexPara, 3, 8)

        DevDeviceIp = device.IP_Adresse

        ipdataF.IPv4_HostName = IPHostname
        ipdataF.IPv4_Addr = device.IP_Adresse
        Ergebnis = ipdataF.ShowDialog() ' The form is shown modally.
        DoEvents(False)


        If Ergebnis <> System.Windows.Forms.DialogResult.OK Then GoTo LABEL_Exit

        IPA = ipdataF.txtIPAddr.Text
        IPM = ipdataF.txtIPMask.Text
        IPG = ipdataF.txtGateway.Text

        ' Compares the typed text with the stored hostname, so a hostname-only change still
        ' reaches the save step even when the resolved address is unchanged.
        FlagNewHostname = (IPA <> IPHostname)

        DevIpAddrChanged = (device.IP_Adresse <> IPA)
        DevMaskChanged = (device.IP_SubnetMask <> IPM)
        DevGateChanged = (device.IP_Gateway <> IPG)

        ' With nothing changed, the handler exits without contacting the device.
        If (DevIpAddrChanged = False) And (DevMaskChanged = False) And (DevGateChanged = False) And (FlagNewHostname = False) Then GoTo LABEL_Exit

        ' Keeps the typed text, which may be a hostname, for the database. IPA becomes the
        ' resolved numeric address used toward the device.
        NewDevDeviceIp = IPA

        HostnameChanged = False
        If IPF.IsIpAddr(IPA) = False Then
            IPA = IPF.Get_RemoteIP(IPA, 0)
            If (IPA = "") Then
                Call Display_HostnameErrorMsg(NewDevDeviceIp, True)
                GoTo LABEL_Exit
            End If

            ' Recomputed because the first comparison used the typed hostname, not the resolved
            ' address.
            DevIpAddrChanged = (device.IP_Adresse <> IPA)
            HostnameChanged = True
        End If

        Dim VorwahlRF1 As String


        ' The device is contacted only when a network value differs. A hostname-only change skips
        ' straight to saving.
        If (DevIpAddrChanged = True) Or (DevMaskChanged = True) Or (DevGateChanged = True) Then

            lstInfo.Items.Clear()
            AddList(StringS("-", 150), False)
            Call pause(200)

            If IsRFIPConfig = True Then
                FI = "RF:"
                FO = ""
                DevIP = ""
                DevSock = ""
            Else
                FI = "UDP:"
                ' Sends to the device's current address, since it has not yet switched to the new
                ' one.
                DevIP = device.IP_Adresse
                FO = LocalHostIP & " -> " & DevIP & ":" & CStr(UDP_DevicePort) & " - "
                DevSock = CStr(UDP_DevicePort)
            End If

            If AcmRFNM_Assigned = True Then
                h1 = using1S("(# Get <ACM-RFNM> online config)", FI)
            Else
                h1 = using2S("(# Get <#> online config)", FI, DeviceDesc)
            End If
            lmsg = FO & h1
            AddList(lmsg, False)

            Req.Initialize()

            VorwahlRF1 = ""
            ' The first "J6*" exchange reads the current config. Req.SetData loads the reply so
            ' that the write below keeps every field except the three addresses.
            Dim hx As String = Build_Online_AA_Config(Req)
            ' "And 255" keeps the byte count within Byte range so CByte does not throw.
            domcom5e.Set_DataAddr(CByte(Len(hx) \ 2 And 255), -1)
            domcom5e.Set_DataHexBuf(hx)
            If AcmRFNM_Assigned = True Then
                RoutingAlreadySet = True
            End If
            If Send_DomCom(DevIP, DevSock, TypDev, SNrDev, DeviceDesc, "J6*", -2, 2, False, VorwahlRF1) = False Then
                lmsg = "ERROR " & Format2(h1, VorwahlRF1)
                AddList(lmsg, True)
                AddList(StringS("-", 150), False)
                GoTo LABEL_Exit
            End If
            Req.SetData(VorwahlRF1)


            If (DevIpAddrChanged = True) Then
                lmsg = LG(209) & ": " & DevIP & " -> " & IPA
                AddList(lmsg, False)
                tmsg = AddByVbCrLf(tmsg, lmsg)
            End If
            If (DevMaskChanged = True) Then
                lmsg = LG(1301) & ": " & device.IP_SubnetMask & " -> " & IPM
                AddList(lmsg, False)
                tmsg = AddByVbCrLf(tmsg, lmsg)
            End If
            If DevGateChanged = True Then
                lmsg = LG(1302) & ": " & device.IP_Gateway & " -> " & IPG
                AddList(lmsg, False)
                tmsg = AddByVbCrLf(tmsg, lmsg)
            End If

            ' T01_Update is set to 4, and the three addresses are stored as integers from
            ' IpToLong.
            Req.T01_Update = 4
            Req.T02_Config.C03_Dev_IP = IPF.IpToLong(IPA)
            Req.T02_Config.C04_Dev_SNM = IPF.IpToLong(IPM)
            Req.T02_Config.C05_Dev_Gateway = IPF.IpToLong(IPG)


            If AcmRFNM_Assigned = True Then
                h1 = using1S("(# Set <ACM-RFNM> online config)", FI)
            Else
                h1 = using2S("(# Set <#> online config)", FI, DeviceDesc)
            End If
            lmsg = FO & h1
            AddList(lmsg, False)
            hx = Build_Online_AA_Config(Req)
            domcom5e.Set_DataAddr(CByte(Len(hx) \ 2 And 255), -1)
            domcom5e.Set_DataHexBuf(hx)
            If Send_DomCom(DevIP, DevSock, TypDev, SNrDev, DeviceDesc, "J6*", -2, 2, False, VorwahlRF1) = False Then
                lmsg = "ERROR " & Format2(h1, VorwahlRF1)
                AddList(lmsg, True)
                AddList(StringS("-", 150), False)
                GoTo LABEL_Exit
            End If

            ' IPDevice takes the new values only after the write to the device succeeds.
            IPDevice.IP_Addr = IPA
            IPDevice.IP_Mask = IPM
            IPDevice.IP_Gate = IPG

            AddList(StringS("-", 150), False)
        End If


        ' These assignments run even when the device was not contacted. IP_Adresse holds the typed
        ' text, possibly a hostname, while Save_IPData stores it.
        device.IP_Adresse = NewDevDeviceIp
        device.IP_SubnetMask = IPM
        device.IP_Gateway = IPG

        ' Also saves the address when the typed text differs from the stored hostname, even though
        ' the resolved address stayed the same.
        If DevIpAddrChanged = False Then
            DevIpAddrChanged = (IPHostname <> NewDevDeviceIp)
        End If

        'Hier muss die neue IP-Address reingeschrieben werden
        DoCommit = Save_IPData(IPHostname, DevIpAddrChanged, DevMaskChanged, DevGateChanged)

        ' DoCommit now holds the Save_IPData result, which gates the "RD" commands below.
        deviceF.txtEdit(5).Text = NewDevDeviceIp
        deviceF.txtEdit(IP_M_TXT).Text = device.IP_SubnetMask
        deviceF.txtEdit(16).Text = device.IP_Gateway

        ' After saving the typed hostname, IP_Adresse in memory switches to the resolved numeric
        ' address.
        If HostnameChanged = True Then
            device.IP_Adresse = IPA
        End If

        ' The socket is closed, then there is a one-second pause before any "RD" command is sent.
        CloseSock5(xsock5, True)
        pause(1000)

        If (DoCommit = True) Then
            ' "RD" is sent only when the resolved address differs from the one in place before the
            ' dialog. With ACM-RFNM assigned it goes to every device number returned for that
            ' address.
            If IPA <> DevDeviceIp Then
                If AcmRFNM_Assigned = True Then
                    Dim nr() As Integer
                    Dim TotalNrs As Integer
                    Dim NFd As Boolean

                    nr = LINE1.Get_IPAddressDevicesNr(IPA, NewDevDeviceIp, TotalNrs, NFd)
                    If NFd = False Then
                        Dim j As Integer
                        ' The returned array is read from index 1 to TotalNrs. When NFd is True,
                        ' nothing is sent.
                        For j = 1 To TotalNrs
                            Send_OnlineCmd("RD", nr(j), 0, "", True, 0, False)
                        Next j
                    End If
                Else
                    Send_OnlineCmd("RD", device.DeviceNr, 0, "", True, 0, False)
                End If
            End If
        End If

        SetInfoCaption()
        ' The summary appears only when device values were changed, since tmsg is filled only in
        ' that block.
        If tmsg <> "" Then
            tmsg = LG(428) & " :" & vbCrLf & vbCrLf & tmsg
            MsgBox1(tmsg, MsgBoxStyle.Information, "")
        End If

LABEL_Exit:

        ' Runs for every outcome, so the socket is closed, the dialog unloaded and the buttons
        ' re-enabled even after an error or a cancel.
        CloseSock5(xsock5, True)

        SearchListErrItem()
        ipdataF.Unload()

        cmdEsc.Enabled = True
        cmdConfig.Enabled = True
        MousePointer = 0

    End Sub

#End Region
End Class
