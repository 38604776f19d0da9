' These are the routing and configuration steps of an IP/RF device configuration form.
' SetInfoCaption and AddList show the target device and a running log. Get_LinePCNameAndPortNr
' fills LineData with the address and port the device should report to. Search_DeviceRoutingInfo
' and Write_RoutingInfo then read and write the device's routing table through Send_DomCom.
' SetDevice_DeviceConfig and SetDevice_OnlineAliveTime adjust the online flag and alive timing.
' Each Send_DomCom call is preceded by domcom5e.Set_DataAddr and, where data is sent,
' Set_DataHexBuf, so the request payload is staged in domcom5e before the command goes out.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Math
Imports skwsock5.winsock
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports skwcomm4
Imports cyvilor
Imports calderio

Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the header label in three parts: the configure-command caption with the device IP and
    ''' optional hostname, then an optional quoted ACM RF NetManager description on a new line, then
    ''' the device description, type name and type/serial.
    ''' </summary>
    Private Sub SetInfoCaption()
        Dim sInfo As String
        Dim TypNummer As Integer
        Dim IPIsHostname As Boolean
        Dim txt As String

        sInfo = deviceF.cmdConfigIPDevice.Text
        sInfo = sInfo & (" - IP: " & device.IP_Adresse)

        ' A value in the hostname edit box that IPF.IsIpAddr rejects counts as a hostname and is
        ' appended in parentheses after the IP.
        IPHostname = deviceF.txtEdit(5).Text
        IsHostname = Not (IPF.IsIpAddr(IPHostname))

        If IsHostname Then
            sInfo = sInfo & (" (" & IPHostname & ")")
        End If
        ' The device lookup uses type "2D" for ELS-TW and "6D" otherwise; without an assigned
        ' NetManager, or when no device number above zero is found, only a line break is added.
        If AcmRFNM_Assigned Then
            Dim TypNo As String
            If (IsELSTW = True) Then
                TypNo = "2D"
            Else
                TypNo = "6D"
            End If
            Dim aDeviceNr As Integer = 0
            aDeviceNr = AcmRFNM.Get_AcmRFNM_DeviceNr(TypNo, IPHostname, IPIsHostname)
            ' If IPIsHostname is True after either lookup, the sub returns before lblInfo is
            ' updated, so the previous caption stays visible.
            If IPIsHostname Then Exit Sub
            If aDeviceNr > 0 Then
                txt = AcmRFNM.Get_AcmRFNM_Description(aDeviceNr, IPIsHostname)
                If IPIsHostname Then Exit Sub
                sInfo = sInfo & vbCrLf & AddChr34(txt) & " "
            Else
                sInfo = sInfo & (vbCrLf)
            End If
        Else
            sInfo = sInfo & (vbCrLf)
        End If
        sInfo = sInfo & ("-> " & AddChr34(device.DeviceDesc) & " - ")
        ' DeviceTyp is hex text, e.g. "2D" gives 45; that number indexes xDeviceTypen only when it
        ' lies within the array bounds, otherwise no type name is added.
        TypNummer = valHexStrI(DeviceTyp)
        If (TypNummer >= LBound(xDeviceTypen) And TypNummer <= UBound(xDeviceTypen)) Then
            sInfo = sInfo & (xDeviceTypen(TypNummer))
        End If
        sInfo = sInfo & (using2S(" (#.#)", DeviceTyp, DeviceSNr))

        lblInfo.Text = sInfo
    End Sub

    ''' <summary>
    ''' Appends a line to the log list box and selects it so the newest entry stays visible; error
    ''' lines are tagged through ItemData so SearchListErrItem can find them later.
    ''' </summary>
    Private Sub AddList(ByVal s As String, Optional ByVal IsErrMsg As Boolean = False)
        ' Calls from a non-UI thread are re-posted to the form's thread with the same arguments,
        ' because list box members must only be touched on the thread that owns the control.
        If lstInfo.InvokeRequired Then
            Dim d As New AddListCallback(AddressOf AddList)
            Invoke(d, New Object() {s, IsErrMsg})
        Else
            lstInfo.AddItem(s)
            lstInfo.ListIndex = lstInfo.ListCount - 1
            If (IsErrMsg) Then
                ' Only error lines get ItemData 1; normal lines keep the default 0.
                lstInfo.ItemData(lstInfo.ListIndex) = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the first log line whose ItemData is non-zero, i.e. the first line added with
    ''' IsErrMsg True, and stops there; with no error lines the selection is left unchanged.
    ''' </summary>
    Private Sub SearchListErrItem()
        Dim I As Integer
        For I = 0 To lstInfo.ListCount - 1
            If lstInfo.ItemData(I) = 0 Then Continue For

            ' The short pause runs before the selection change, so the jump to the error line
            ' happens after the list has been filled and shown.
            ELS5_FCT.pause(200)
            lstInfo.ListIndex = I
            Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Fills LineData with the IP, its 8-hex-digit form, the port and its 4-hex-digit form that the
    ''' device will be told to report to. It returns True only when it reaches the end; each early
    ''' Exit Function leaves the default False.
    ''' </summary>
    Private Function Get_LinePCNameAndPortNr() As Boolean
        Dim PSrvIP As String
        Dim HostName As String
        Dim PSrvHostname As String
        Dim LineNr As Integer
        Dim IsErr As Boolean
        Dim i As Integer

        ' Without an online line the else branch falls back to UDP broadcast, with all-F IP hex
        ' and the device UDP port.
        If (ELSLINE_ONLINE2) Then
            LineNr = device.LineNr
            If LineNr = 0 Then
                If device.OnlineStatus <> 0 Then
                    If DO_DEBUGMODE = True Then
                        MsgBox1("Fehler: LineNr = 0", MsgBoxStyle.Exclamation, "DEBUGMODE")
                    End If
                End If

                ' A device with no line number uses the line from DoubleIpAddrLineNr if one is
                ' set; otherwise it uses the local PC name and local IP. In that case LineNr stays
                ' 0, so the line-specific block below is skipped.
                If Me.DoubleIpAddrLineNr > 0 Then
                    LineNr = Me.DoubleIpAddrLineNr
                    HostName = LINE1.Get_LinePCName(LineNr, IsErr)
                    If IsErr = True Then Exit Function
                Else
                    HostName = PC_NAME
                    LineData.ip = LocalHostIP
                    LineData.ipHex8 = IPF.IpToString4Hex(LineData.ip)
                End If
            Else
                HostName = LINE1.Get_LinePCName(LineNr, IsErr)
                If IsErr = True Then Exit Function
            End If
            ' An empty line PC name falls back to PC_NAME, and if that is empty too, to the
            ' lower-cased local host name from the socket.
            If (HostName = "") Then
                If (PC_NAME = "") Then
                    HostName = LCase(wsock.LocalHostName)
                Else
                    HostName = PC_NAME
                End If
            End If
            If (LineNr > 0) Then
                ' Line 1-8
                LineData.ip = ""
                PSrvHostname = LINE1.Get_LinePSrvIP2(LineNr, IsErr)
                If IsErr = True Then Exit Function
                If (PSrvHostname = "") Then
                    ' keine PSrv
                    If StrEqual(HostName, PC_NAME) Then
                        LineData.ip = LocalHostIP
                    Else
                        LineData.ip = IPF.Get_RemoteIP(HostName, 0)
                    End If
                Else
                    ' With a print server configured, up to four resolved addresses of the host
                    ' (index 0 to 3) are compared with the server entry, and the first exact match
                    ' is used; an empty resolution shows a hostname error and ends the search.
                    For i = 0 To 3
                        PSrvIP = IPF.Get_RemoteIP(HostName, i)
                        If (PSrvIP = "") Then
                            If (PSrvHostname = "") Then Exit For
                            LINE1.Display_HostnameErrorMsg(PSrvHostname, False)
                            Exit For
                        End If
                        If (PSrvIP = PSrvHostname) Then
                            LineData.ip = PSrvIP
                            Exit For
                        End If
                    Next i
                    ' If no resolved address matched, the host's own address is used instead:
                    ' LocalHostIP for this PC, otherwise the first resolved address.
                    If (LineData.ip = "") Then
                        If StrEqual(HostName, PC_NAME) Then
                            LineData.ip = LocalHostIP
                        Else
                            LineData.ip = IPF.Get_RemoteIP(HostName, 0)
                        End If
                    End If
                End If
                ' No usable IP after all fallbacks aborts with a hostname error and a False
                ' result.
                If (LineData.ip = "") Then
                    LINE1.Display_HostnameErrorMsg(HostName, False)
                    Exit Function
                End If

                LineData.ipHex8 = IPF.IpToString4Hex(LineData.ip)
                LineData.PSrvPort = LINE1.Get_LinePSrvPort(LineNr, IsErr)
                If IsErr = True Then Exit Function
                If (LineData.PSrvPort < 1024) Or (LineData.PSrvPort > 32000) Then
                    LineData.PSrvPort = 9600 + LineNr
                End If
            End If

            ' Only a device with neither its own line nor a double-IP line uses the form's UDP
            ' port; every other case encodes the print server port resolved above.
            If device.LineNr = 0 AndAlso Me.DoubleIpAddrLineNr = 0 Then
                LineData.PSrvPort = Me.UDP_DevicePort
                LineData.portHex4 = hex0(UDP_DevicePort, 4)
            Else
                LineData.portHex4 = hex0(LineData.PSrvPort, 4)
            End If
        Else
            ' noch keine Line auf ONLINE geschaltet > UDP-Broadcast
            LineData.ipHex8 = "FFFFFFFF"
            ' Broadcast mode needs no name resolution: the IP is BROADCAST_IP and the port is the
            ' device UDP port in both decimal and hex.
            LineData.portHex4 = hex0(UDP_DevicePort, 4)
            LineData.ip = BROADCAST_IP
            LineData.PSrvPort = UDP_DevicePort

        End If

        Get_LinePCNameAndPortNr = True
    End Function
    ''' <summary>
    ''' Asks the user to confirm and returns the 10-character type+serial string in DallevexPara. It
    ''' returns False when the user declines, cancels the dialog, or the dialog's value is not 10
    ''' characters long.
    ''' </summary>
    Private Function Change_SolnoRioData(ByRef DallevexPara As String) As Boolean
        Dim ReturnValue As String = "IPConfigurator"
        Dim DialogResult As Windows.Forms.DialogResult


        Select Case DeviceTyp2

            ' For these device types the type and serial already identify the target, so after a
            ' Yes the parameter is just DeviceTyp2 followed by DeviceSNr.
            Case "26", "2D", "2E", "2F", "62", "6D"
                ' überall IP-Adre+Port schon gesetzt und auch codiert
                If MsgBox1(Format2(LG(1763), ReturnValue), vbQuestion Or vbYesNo Or vbDefaultButton2, "") <> vbYes Then
                    Change_SolnoRioData = False
                    Exit Function
                Else
                    DallevexPara = DeviceTyp2 & DeviceSNr
                    Change_SolnoRioData = True
                End If

            Case Else
                ' Other types get a differently worded question and then the netmdatamfF dialog,
                ' which supplies the target through its Tag.
                If MsgBox1(DEVICE2.RenameIfRFOrITTNM(DeviceTyp2, Format2(LG(1561), ReturnValue)), vbQuestion Or vbYesNo Or vbDefaultButton2, "") <> vbYes Then
                    Change_SolnoRioData = False
                    Exit Function
                End If
                Dim dlg As New netmdatamfF

                ' The Tag is read before the dialog is unloaded, and the pause lies between
                ' showing and unloading it.
                DialogResult = dlg.ShowDialog
                ReturnValue = dlg.Tag
                pause(100)
                dlg.Unload()
                If (DialogResult = Windows.Forms.DialogResult.OK) Then
                    ' Anything other than a 2-character type plus an 8-character serial is
                    ' rejected, leaving the result False.
                    If (ReturnValue.Length <> 10) Then Exit Function

                    DallevexPara = ReturnValue
                    Change_SolnoRioData = True
                End If

        End Select
    End Function

    ''' <summary>
    ''' Splits the type+serial string into IPDevice.Typ (characters 1-2) and IPDevice.SerienNr
    ''' (characters 3-10) and sets a description. For example "2612345678" gives type "26" and
    ''' serial "12345678". An empty string changes nothing.
    ''' </summary>
    Private Sub Set_IPDeviceValues(ByVal DallevexPara As String)
        If (DallevexPara.Length = 0) Then Exit Sub

        IPDevice.Typ.Value = Mid(DallevexPara, 1, 2)
        IPDevice.SerienNr.Value = Mid(DallevexPara, 3, 8)
        ' Types "26" (ELS) and "62" (ENiQ) are named as NetManager or AccessManager depending on
        ' whether an ACM RF NetManager is assigned; all others take DeviceDesc.
        Select Case IPDevice.Typ.Value

            Case "26"   ' RF ELS
                If (AcmRFNM_Assigned) Then
                    IPDevice.Description = "ELS ACM RF NetManager V7/V8"
                Else
                    IPDevice.Description = "ELS AccessManager"
                End If

            Case "62"   ' RF ENiQ
                If (AcmRFNM_Assigned) Then
                    IPDevice.Description = "ENiQ ACM RF NetManager"
                Else
                    IPDevice.Description = "ENiQ AccessManager"
                End If
            Case Else
                IPDevice.Description = DeviceDesc
        End Select

    End Sub

    ''' <summary>
    ''' Opens the UDP listener on wsock, either on port 47119 or on the device UDP port. It binds to
    ''' xsock5.LocalHostIP2 when that is set, otherwise to the default address. Returns False and
    ''' closes wsock when a socket error was flagged.
    ''' </summary>
    Private Function wsock_Listen(ByVal Use_47119 As Boolean) As Boolean
        ' A bound xsock5 is closed and its bind port reset to 0 first, since another network
        ' access such as mirror mode may still hold the socket.
        If xsock5.LocalBindPort > 0 Then
            ' es gibt im Moment, noch einen anderen Netz-Zugriff!
            ' z.B. MirrorMode
            CloseSock5(xsock5, True)
            xsock5.LocalBindPort = 0
        End If

        wsock.Protocol = System.Net.Sockets.ProtocolType.Udp

        Dim xsock5_LocalHostIP2 As String
        xsock5_LocalHostIP2 = xsock5.LocalHostIP2
        ' SocketError is cleared before binding so that only an error raised during this bind and
        ' listen sequence causes the False result.
        Me.SocketError = (False)

        If (xsock5_LocalHostIP2 = "") Then
            If (Use_47119) Then
                AddList("Starting UDP-Listener on port: 47119 ...", False)
                wsock.Bind(47119, "")
            Else
                AddList(using1I("Starting UDP-Listener on port: # ...", UDP_DevicePort), False)
                wsock.Bind(UDP_DevicePort, "")
            End If
        Else
            If (Use_47119) Then
                AddList(using1S("Starting UDP-Listener (#) on port: 47119 ...", xsock5_LocalHostIP2), False)
                wsock.Bind(47119, xsock5_LocalHostIP2)
            Else
                AddList(using2S("Starting UDP-Listener (#) on port: # ...", xsock5_LocalHostIP2, CStr(UDP_DevicePort)), False)
                wsock.Bind(UDP_DevicePort, xsock5_LocalHostIP2)
            End If
        End If
        wsock.Listen(False)
        If (Me.SocketError = True) Then
            wsock.xClose()
            Return False
        End If

        Return True
    End Function



    ''' <summary>
    ''' Walks the device's routing entries from index 1 upward with "L2*" reads until an entry names
    ''' the expected partner. RTNo34 = 3 expects this device's type+serial; other values expect
    ''' AcmRFNM_TypSNr. On a match it returns the entry in RoutingData and its index in RTNo. Index
    ''' 1 is handled separately: it is checked and rewritten if needed, but never tested as a match.
    ''' </summary>
    Private Function Search_DeviceRoutingInfo(ByVal dTyp As String, ByVal dSNr8 As String, ByVal dDesc As String, ByVal RTNo34 As Integer,
                                           ByRef RTNo As Integer, ByRef RoutingFound As Boolean, ByRef RoutingData As String) As Boolean
        Dim DeviceMsg As String
        Dim sBefehl As String
        Dim sData As String
        Dim Msg As String
        Dim DT As String
        Dim ConfuIP As String
        Dim ConfuPort As String
        Dim i As Integer
        Dim ii As Integer


        ' In RF mode IP and port stay empty and Send_DomCom goes over RF; otherwise the device IP
        ' and UDP port are the target.
        If Me.IsRFIPConfig Then
            ConfuIP = ""
            ConfuPort = ""
            DT = ""
        Else
            DT = Me.LocalHostIP & " -> " & Me.IPDevice.IP_Addr & ":" & Me.UDP_DevicePort & " - "
            ConfuIP = Me.IPDevice.IP_Addr
            ConfuPort = Me.UDP_DevicePort
        End If

        i = 0
        Do
            ' i is incremented before use, so the first routing index queried is 01.
            i = i + 1
            sBefehl = "L2*"
            ' RTNo is reset to -1 on each pass, so a return without a match reports -1.
            RTNo = -1
            DeviceMsg = ""
            ' The read request carries the routing index as two hex digits, e.g. index 10 becomes
            ' "0A".
            domcom5e.Set_DataAddr(1, -1)
            domcom5e.Set_DataHexBuf(hex0(i, 2))
            If (Not (Send_DomCom(ConfuIP, ConfuPort, dTyp, dSNr8, dDesc, sBefehl, -2, 2, False,
                       DeviceMsg))) Then
                Msg = Format2(using1I("Error reading routing(#) data", i), dDesc)
                AddList(Msg)
                Exit Function
            End If

            ' Entry 1 holds the 14-character routing address at character 91 of the reply. If it
            ' differs from the wanted value, the whole entry is written back with "K2*".
            If (i = 1) Then
                Dim CurRouting As String = Mid(DeviceMsg, 91, 14)
                Dim NewRouting As String
                ' RTNo34 = 3 routes to "03" followed by IP and port in hex. The LineData address
                ' is used in RF mode or without an assigned NetManager; otherwise the local host
                ' IP and UDP port are used.
                If (RTNo34 = 3) Then
                    If Me.IsRFIPConfig Then
                        NewRouting = "03" & LineData.ipHex8 & LineData.portHex4
                    ElseIf Not Me.AcmRFNM_Assigned Then
                        NewRouting = "03" & LineData.ipHex8 & LineData.portHex4
                    Else
                        NewRouting = "03" & IPF.IpToString4Hex(Me.LocalHostIP) & hex0(Me.UDP_DevicePort, 4)
                    End If
                Else
                    ' Other RTNo34 values use the serial bytes in swapped order, e.g. serial
                    ' "12345678" gives "00000078560000".
                    NewRouting = "000000" & Mid(Me.IPDevice.SerienNr.Value, 7, 2) & Mid(Me.IPDevice.SerienNr.Value, 5, 2) & "0000"
                End If
                ' An already correct entry 1 is not rewritten; Continue Do moves straight on to
                ' index 2.
                If (CurRouting = NewRouting) Then Continue Do

                sBefehl = "K2*"
                Mid(DeviceMsg, 91, 14) = NewRouting
                ' The write payload is the index byte "01" followed by the modified entry, as hex
                ' text.
                sData = hex0(1, 2) & DeviceMsg
                ' Two hex characters make one byte, so the length is half the text length, masked
                ' to 0..255.
                Dim DataLen As Byte = CByte((Len(sData) \ 2) And 255)
                domcom5e.Set_DataAddr(DataLen, -1)
                domcom5e.Set_DataHexBuf(sData)
                ' After a successful write the loop also continues with index 2, skipping the
                ' reply checks below for entry 1.
                If (Send_DomCom(ConfuIP, ConfuPort, dTyp, dSNr8, dDesc, sBefehl, -2, 2, False, DeviceMsg)) Then Continue Do

                Msg = Format2(using1I("Error writing routing(#) data", i), dDesc)
                AddList(Msg)
                Exit Function
            End If

            ' A reply starting with "00" counts as an empty entry. With RTNo34 = 3 the search
            ' keeps going until four of these come in a row, then returns True without a match;
            ' other values stop at the first one.
            Msg = Mid$(DeviceMsg, 1, 2)
            If (Msg = "00") Then
                Select Case RTNo34
                    Case 3
                        ii += 1
                        If (ii > 3) Then
                            Return True
                        End If
                        ' nicht aufgeben, noch mal probieren ...

                    Case Else
                        Return True
                End Select

            Else
                ' Any non-empty entry resets the counter, so only consecutive empty entries end
                ' the search.
                ii = 0
            End If

            ' The first ten characters of the entry are its 2-character type and 8-character
            ' serial, compared against the expected partner.
            If (RTNo34 = 3) Then
                RoutingFound = (Mid(DeviceMsg, 1, 10) = DeviceTyp2 & DeviceSNr)
            Else
                RoutingFound = (Mid(DeviceMsg, 1, 10) = AcmRFNM_TypSNr)
            End If
            If (RoutingFound = True) Then Exit Do

        Loop

        ' Only a match reaches this point, so RoutingData and RTNo are set just for found entries.
        RoutingData = DeviceMsg
        RTNo = i
        Return True
    End Function

    ' Write_RoutingInfo
    ' -----------------
    ' Routing/Querverweis-Adresse eintragen

    Private Function Write_RoutingInfo(ByVal index As Integer, ByVal WriteAcmRFNMDevice As Boolean, ByVal CryptoSigNonce As Integer, ByRef ConfigMsg As String) As Boolean

        ' Write_RoutingInfo builds one routing entry as hex text, sends it with "K2*" and, for
        ' index 254 (hex "FE"), waits for the device to announce itself before deriving and
        ' storing a shared crypto key. Which entry is written and to which device depends on
        ' WriteAcmRFNMDevice, AcmRFNM_Assigned and index. It returns True only when the end is
        ' reached.
        Dim DM As String
        Dim RoutingData As String
        Dim Index16 As String
        Dim MyService As String
        Dim NewTyp2 As String
        Dim NewSNr8 As String
        Dim NewPublicKey As String
        Dim StatusParamByte As String
        Dim IpPort As String
        Dim ConfuTyp As String
        Dim ConfuIP As String
        Dim ConfuIPPort As String
        Dim OldService As String
        Dim ConfDeviceTyp1 As String
        Dim ConfDeviceTyp2 As String
        Dim ConfDeviceSNr8 As String
        Dim Msg As String
        Dim TempMsg As String
        Dim AcmStatusNonce As String
        Dim AcmNonce As String
        Dim AssignedNrMsg As String
        Dim Num2Typ As String
        Dim CryptoKey As String
        Dim IsRoutingDataValidForNewType As Boolean
        Dim AliveFlag As Boolean

        ' The service block is 64 zero characters and the old-service, assigned-number and type
        ' fields are 8 zeros each, so these parts of the entry have fixed content.
        MyService = StringS("0", 64)
        OldService = StringS("0", 8)
        AssignedNrMsg = StringS("0", 8)
        Num2Typ = StringS("0", 8)

        ' RF mode sends over RF with empty IP and port; UDP mode addresses the device IP and port
        ' and prefixes log lines with "local -> device:port".
        If (Me.IsRFIPConfig) Then
            ConfuTyp = "RF:"
            IpPort = ""
            ConfuIP = ""
            ConfuIPPort = ""
        Else
            ConfuTyp = "UDP:"
            IpPort = Me.LocalHostIP & " -> " & Me.IPDevice.IP_Addr & ":" & Me.UDP_DevicePort & " - "
            ConfuIP = Me.IPDevice.IP_Addr
            ConfuIPPort = Me.UDP_DevicePort
        End If

        ' 1 + 1 (Index)

        Index16 = hex0(index, 2)

        ' Get_SourceDevice is called on domcom5e before the entry is built.
        domcom5e.Get_SourceDevice()

        DM = AddChr34(Me.DeviceDesc)

        Dim statNonce As Integer
        Dim nNonce As Integer
        Dim nNonce16 As String
        Dim statNonce16 As String
        Dim sigNonce16 As String

        ' All three nonces come from CryptoSigNonce raised to at least 1, so 0 or a negative value
        ' is sent as "01".
        nNonce = MaxI(CryptoSigNonce, 1)
        nNonce16 = hex0(nNonce, 2)
        statNonce = MaxI(CryptoSigNonce, 1)
        statNonce16 = hex0(statNonce, 2)
        sigNonce16 = hex0(MaxI(CryptoSigNonce, 1), 2)

        ' Writing the NetManager itself: index 254 enters the system's own antenna (type "01",
        ' serial from ANLAGEN_NR) with a public key derived from SM_PrivateKey_X.
        If (WriteAcmRFNMDevice) Then

            If (index = 254) Then
                ' eigene Antenne eintragen
                NewTyp2 = "01"
                NewSNr8 = str0(ANLAGEN_NR, 8)

                Msg = String.Format("({0} Set <{1}> <{2}.{3}> routing(FE) data)", ConfuTyp, DM, NewTyp2, NewSNr8)

                AcmStatusNonce = "01"
                AcmNonce = "00"
                StatusParamByte = str0(RF_OnlineChannel, 2)
                StatusParamByte = StatusParamByte & "00" & Mid(Me.IPDevice.SerienNr.Value, 7, 2) & Mid(Me.IPDevice.SerienNr.Value, 5, 2) & "0000"

                ConfDeviceTyp1 = DeviceTyp
                ConfDeviceTyp2 = DeviceTyp2
                ConfDeviceSNr8 = DeviceSNr

                NewPublicKey = domcom5e.Create_PublicFromPrivateKey(Me.SM_PrivateKey_X)

            Else
                ' Any other index on the NetManager points to the NetManager's own type and
                ' serial, with the public key from its last broadcast.
                NewTyp2 = Mid(AcmRFNM_TypSNr, 1, 2)
                NewSNr8 = Mid(AcmRFNM_TypSNr, 3, 8)

                Msg = String.Format("({0} Set <{1}> <{2}.{3}> routing({4}) data)", ConfuTyp, DM, NewTyp2, NewSNr8, Index16)

                AcmStatusNonce = "07"
                AcmNonce = "00"
                StatusParamByte = str0(RF_OnlineChannel, 2)
                StatusParamByte = StatusParamByte & "00" & Mid(Me.IPDevice.SerienNr.Value, 7, 2) & Mid(Me.IPDevice.SerienNr.Value, 5, 2) & "0000"

                ConfDeviceTyp1 = DeviceTyp
                ConfDeviceTyp2 = DeviceTyp2
                ConfDeviceSNr8 = DeviceSNr

                NewPublicKey = bcData_RFNM._04_KEY_DEV_PUB

            End If

        Else

            ' With an assigned NetManager the entry is written to the NetManager (ConfDevice
            ' values come from AcmRFNM_TypSNr), not to the configured device.
            If (Me.AcmRFNM_Assigned) Then

                If (index = 254) Then
                    NewTyp2 = "01"
                    NewSNr8 = str0(ANLAGEN_NR, 8)

                    Msg = String.Format("({0} Set <ACM-RFNM> <{1}.{2}> routing(FE) data)", ConfuTyp, NewTyp2, NewSNr8)

                    AcmStatusNonce = "01"
                    AcmNonce = "03"
                    ' Here the status parameters carry the local IP and UDP port in hex, so the
                    ' NetManager reports to this PC.
                    StatusParamByte = IPF.IpToString4Hex(Me.LocalHostIP) & hex0(Me.UDP_DevicePort, 4)

                    ConfDeviceTyp1 = Mid(AcmRFNM_TypSNr, 1, 2)
                    ConfDeviceTyp2 = ConfDeviceTyp1
                    ConfDeviceSNr8 = Mid(AcmRFNM_TypSNr, 3, 8)

                    NewPublicKey = domcom5e.Create_PublicFromPrivateKey(Me.SM_PrivateKey_X)

                Else
                    ' For other indexes the NetManager entry names the configured device, with
                    ' that device's broadcast public key.
                    NewTyp2 = Me.DeviceTyp2
                    NewSNr8 = Me.DeviceSNr

                    Msg = String.Format("({0} Set <ACM-RFNM> <{1}.{2}> routing({3}) data)", ConfuTyp, NewTyp2, NewSNr8, Index16)

                    AcmStatusNonce = "07"
                    AcmNonce = "00"
                    StatusParamByte = str0(RF_OnlineChannel, 2)
                    StatusParamByte = StatusParamByte & "00" & Mid(DeviceSNr, 7, 2) & Mid(DeviceSNr, 5, 2) & "0000"

                    ConfDeviceTyp1 = Mid(AcmRFNM_TypSNr, 1, 2)
                    ConfDeviceTyp2 = ConfDeviceTyp1
                    ConfDeviceSNr8 = Mid(AcmRFNM_TypSNr, 3, 8)

                    NewPublicKey = bcData_XDEV._04_KEY_DEV_PUB

                End If
            Else
                ' ELS-TW-Device
                NewTyp2 = "01"
                ' Without a NetManager the device itself gets the type "01" system entry, and its
                ' default service is set on the RF stick.
                NewSNr8 = str0(ANLAGEN_NR, 8)

                Msg = String.Format("({0} Set <{1}> <{2}.{3}> routing(FE) data)", ConfuTyp, DM, NewTyp2, NewSNr8)

                AcmStatusNonce = "01"
                AcmNonce = "03"
                StatusParamByte = IPF.IpToString4Hex(Me.LocalHostIP) & hex0(Me.UDP_DevicePort, 4)

                ConfDeviceTyp1 = DeviceTyp
                ConfDeviceTyp2 = DeviceTyp2
                ConfDeviceSNr8 = DeviceSNr

                NewPublicKey = domcom5e.Create_PublicFromPrivateKey(Me.SM_PrivateKey_X)

                Call RFSTICK1.Set_DefaultService5e(Me.DeviceTyp2, Me.DeviceSNr)

            End If
        End If

        ' Field order is index, type, serial, public key, old service, three nonces, status nonce,
        ' ACM nonce, status parameters, service block, assigned number, number type.
        RoutingData = Index16 & NewTyp2 & NewSNr8 & NewPublicKey
        RoutingData = RoutingData & OldService & nNonce16 & statNonce16 & sigNonce16
        RoutingData = RoutingData & AcmStatusNonce & AcmNonce & StatusParamByte & MyService
        RoutingData = RoutingData & AssignedNrMsg & Num2Typ

        ' Any total other than 186 characters aborts with False. With the 64-character service
        ' block, 12 characters of status parameters and the fixed 2- and 8-character fields, 122
        ' characters are fixed, so the public key must supply exactly 64.
        If (Len(RoutingData) <> 186) Then Exit Function

        Dim AnswerMsg As String = ""
        If (IsRoutingDataValidForNewType) Then Exit Function

        ' A 186-character entry gives 93 bytes as the data length.
        Dim DataLen As Byte = CByte((Len(RoutingData) \ 2) And 255)
        domcom5e.Set_DataAddr(DataLen, -1)
        domcom5e.Set_DataHexBuf(RoutingData)

        TempMsg = IpPort & Msg
        AddList(TempMsg)
        ' Each sent entry is logged and also appended to ConfigMsg for the caller's summary.
        ConfigMsg = AddByVbCrLf(ConfigMsg, TempMsg)

        If (Send_DomCom(ConfuIP, ConfuIPPort, ConfDeviceTyp1, ConfDeviceSNr8, DM, "K2*", -2, 2, False, AnswerMsg) = False) Then
            TempMsg = "ERROR " & Format2(TempMsg, AnswerMsg)
            AddList(TempMsg)
            ' A failed write at index 254 on the NetManager only beeps and carries on to the
            ' broadcast wait; every other failure returns False.
            If index = 254 AndAlso WriteAcmRFNMDevice Then
                BeepZ()
            Else
                Exit Function
            End If
        End If

        If (index = 254) Then

            Dim BCKString As String
            ' The expected CPU ID in the announcement is the NetManager's, unless the NetManager
            ' itself was written or none is assigned, in which case the device's is expected.
            BCKString = bcData_RFNM._03_CPU_ID
            If WriteAcmRFNMDevice OrElse Not Me.AcmRFNM_Assigned Then
                BCKString = bcData_XDEV._03_CPU_ID
            End If

            ' RF mode waits for the device broadcast. UDP mode waits 15 seconds for the device to
            ' restart and then sends an alive request; either failure returns False.
            If Me.IsRFIPConfig Then
                If Not (RFSTICK1.WaitForDeviceBroadcast2(ConfDeviceTyp2, ConfDeviceSNr8, BCKString, True, False)) Then Exit Function

            Else
                pause(15000)
                domcom5e.Set_DataAddr(0, -1)
                If Not (RFSTICK1.Get_AliveRequest(ANLAGEN_NR, ConfDeviceTyp2, ConfDeviceSNr8, DM, True, True, BCKString, AliveFlag)) Then Exit Function

            End If

            If (WriteAcmRFNMDevice) Then
                bcData_XDEV = RFSTICK1.Copy_BroadcastData(xBroadcastData)
                ' The shared key comes from the broadcast public key combined with
                ' SM_PrivateKey_X.
                CryptoKey = domcom5e.Create_SharedFromPublicAndPrivateKey(bcData_XDEV._04_KEY_DEV_PUB, Me.SM_PrivateKey_X)

                ' The stored shared key is the CPU ID followed by the shared key, and it is
                ' written only when it changed.
                RoutingData = bcData_XDEV._03_CPU_ID & CryptoKey
                If (device.ProCPUSharedKey <> RoutingData) Then
                    device.ProCPUSharedKey = RoutingData
                End If
                ' The crypted service takes the nonce flag (broadcast nonce equal to 1) and the
                ' download counter from the same broadcast.
                RFSTICK1.Set_CryptedService5e(ConfDeviceTyp2, ConfDeviceSNr8, CryptoKey, CBool(bcData_XDEV._10_NONCE = 1), CInt(bcData_XDEV._06_CNT_SM_DL))
            Else
                Dim CK As String
                Dim NN As Boolean
                Dim CCT As Integer

                ' With an assigned NetManager the key and counters come from its broadcast, and
                ' device.ProCPUSharedKey is left as it is; without one the device broadcast is
                ' used and the stored key is updated.
                If (Me.AcmRFNM_Assigned) Then
                    bcData_RFNM = RFSTICK1.Copy_BroadcastData(xBroadcastData)
                    CK = domcom5e.Create_SharedFromPublicAndPrivateKey(bcData_RFNM._04_KEY_DEV_PUB, Me.SM_PrivateKey_X)
                    NN = CBool(bcData_RFNM._10_NONCE = 1)
                    CCT = CInt(bcData_RFNM._06_CNT_SM_DL)
                Else
                    bcData_XDEV = RFSTICK1.Copy_BroadcastData(xBroadcastData)
                    CK = domcom5e.Create_SharedFromPublicAndPrivateKey(bcData_XDEV._04_KEY_DEV_PUB, Me.SM_PrivateKey_X)
                    RoutingData = bcData_XDEV._03_CPU_ID & CK
                    If (device.ProCPUSharedKey <> RoutingData) Then
                        device.ProCPUSharedKey = RoutingData
                    End If

                    NN = CBool(bcData_XDEV._10_NONCE = 1)
                    CCT = CInt(bcData_XDEV._06_CNT_SM_DL)

                End If
                RFSTICK1.Set_CryptedService5e(ConfDeviceTyp2, ConfDeviceSNr8, CK, NN, CCT)
            End If
        End If
        AddList(StringS("-", 150))

        Write_RoutingInfo = True

    End Function




    ''' <summary>
    ''' In RF mode, sets the online feature-unlock bit in the device config read with "P6*" and
    ''' writes it back with "O6*". UDP mode returns True without any access. OnlineFlagHasBeenSet
    ''' becomes True only when a write succeeded.
    ''' </summary>
    Private Function SetDevice_DeviceConfig(ByVal dTyp As String, ByVal dSNr8 As String, ByVal dDesc As String, ByRef OnlineFlagHasBeenSet As Boolean, ByRef ConfigMsg As String) As Boolean
        Dim DeviceMsg As String
        Dim ConfuTyp As String
        Dim ConfuIP As String
        Dim ConfuIPPort As String
        Dim DTmp As String
        Dim DT As String
        Dim Befehl As String
        Dim TempMsg As String

        DeviceMsg = ""
        If (IsRFIPConfig = False) Then
            SetDevice_DeviceConfig = True
        Else
            ConfuTyp = "RF:"
            ConfuIP = ""
            ConfuIPPort = ""
            DT = ""


            DTmp = using2S("(# Get <#> Online config data)", ConfuTyp, dDesc)
            TempMsg = DT & DTmp
            AddList(TempMsg)

            ' The read request carries no data, hence the zero length.
            Befehl = "P6*"
            domcom5e.Set_DataAddr(0, -1)
            If Not (Send_DomCom(ConfuIP, ConfuIPPort, dTyp, dSNr8, dDesc, Befehl, -2, 2, False, DeviceMsg)) Then
                TempMsg = "ERROR " & Format2(DTmp, DeviceMsg)
                AddList(TempMsg)
            Else
                ' Only a 24-character reply (4 + 10 + 8 + 2) is handled; any other length returns
                ' False without a log line.
                If (DeviceMsg.Length = 4 + (8 + 2) + 8 + 2) Then
                    ' Device-Config-Data


                    Dim aByte As Byte
                    ' Characters 9-10 hold the flag byte; bit value 4 marks a device that is
                    ' already known to the ACM and unlocked.
                    aByte = valHexStrB(Mid(DeviceMsg, 9, 2))
                    If (aByte And 4) = 4 Then
                        ' Device war schon Acm bekannt und bereits freigeschaltet
                        TempMsg = "Online config data"
                        TempMsg = TempMsg & " -> " & LG(9)
                        AddList(TempMsg)

                        SetDevice_DeviceConfig = True
                    Else
                        ' unlock the feature
                        DTmp = using2S("(# Set <#> Online config data)", ConfuTyp, dDesc)
                        TempMsg = DT & DTmp
                        AddList(TempMsg)

                        ' The bit is ORed in so the other flags stay as read, e.g. "0A" (10)
                        ' becomes "0E" (14).
                        aByte = aByte Or 4
                        Mid(DeviceMsg, 9, 2) = hex0(aByte, 2)

                        Befehl = "O6*"


                        domcom5e.Set_DataHexBuf(DeviceMsg)

                        ' The 24-character config is sent back as 12 bytes.
                        domcom5e.Set_DataAddr(12, -1)
                        If Not (Send_DomCom(ConfuIP, ConfuIPPort, dTyp, dSNr8, dDesc, Befehl, -2, 2, False, DeviceMsg)) Then
                            TempMsg = "ERROR " & Format2(DTmp, DeviceMsg)
                            AddList(TempMsg)
                        Else
                            TempMsg = "FeatureUnlock-Flag has been set to ONLINE"
                            AddList(TempMsg)
                            ConfigMsg = AddByVbCrLf(ConfigMsg, TempMsg)
                            ' A failed write logs an error and leaves both the result and
                            ' OnlineFlagHasBeenSet untouched.
                            OnlineFlagHasBeenSet = True
                            SetDevice_DeviceConfig = True
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads the alive settings with "FA*", replaces the interval and offset fields and writes them
    ''' back with "EA*". It returns True only when the write succeeds; otherwise it logs an error
    ''' and returns False.
    ''' </summary>
    Private Function SetDevice_OnlineAliveTime(ByVal dTyp As String, ByVal dSNr8 As String, ByVal dDesc As String, ByRef ConfigMsg As String) As Boolean
        Dim DeviceMsg As String
        Dim ConfuIP As String
        Dim DTmp As String
        Dim DT As String
        Dim Befehl As String
        Dim TempMsg As String
        Dim IP As String
        Dim ConfuIPP As String

        DeviceMsg = ""
        ' RF mode sends with empty IP and port; UDP mode targets the device and prefixes the log
        ' with the route.
        If (IsRFIPConfig = True) Then
            ConfuIP = "RF:"
            IP = ""
            ConfuIPP = ""
            DT = ""
        Else
            ConfuIP = "UDP:"
            IP = Me.IPDevice.IP_Addr
            ConfuIPP = Me.UDP_DevicePort
            DT = Me.LocalHostIP & " -> " & IP & ":" & ConfuIPP & " - "
        End If

        DTmp = using2S("(# Get <#> AliveTime data)", ConfuIP, dDesc)
        TempMsg = DT & DTmp
        AddList(TempMsg)

        Befehl = "FA*"
        domcom5e.Set_DataAddr(0, -1)
        If Not (Send_DomCom(IP, ConfuIPP, dTyp, dSNr8, dDesc, Befehl, -2, 2, False, DeviceMsg)) Then
            TempMsg = "ERROR " & Format2(DTmp, DeviceMsg)
            AddList(TempMsg)
        Else
            ' The interval starts at character 135 as 8 hex characters in low-high byte order, and
            ' the offset follows in the next 8.
            Dim Pos As Integer = 135
            Dim sOld As String = Mid(DeviceMsg, Pos, 2 * 4) ' vom Device

            Dim Intervall As Integer
            Dim Offset As Integer

            ' vom Device
            Intervall = valH8LoHi(Mid(DeviceMsg, Pos, 2 * 4))
            ' The value read from the device is replaced two lines later; the interval written is
            ' always 900 * 1024 = 921600, shown as 900 s.
            Intervall = Intervall \ 1024
            Offset = valH8LoHi(Mid(DeviceMsg, Pos + 2 * 4, 2 * 4))
            Intervall = 900 * 1024

            Mid(DeviceMsg, Pos, 2 * 4) = hex0LoHi(Intervall, 2 * 4)

            ' The offset spreads devices by number, e.g. AliveOffset 2048 and DeviceNr 10003 give
            ' 6144, shown as 6 s. A DeviceNr below 10000 gives a negative offset.
            Offset = AliveOffset * (device.DeviceNr - 10000)

            Mid(DeviceMsg, Pos + 2 * 4, 2 * 4) = hex0LoHi(Offset, 2 * 4)

            Befehl = "EA*"

            ' The whole modified reply is sent back; its byte count is half the hex length, masked
            ' to 0..255.
            domcom5e.Set_DataAddr(CByte(DeviceMsg.Length \ 2 And 255), -1)
            domcom5e.Set_DataHexBuf(DeviceMsg)
            If Not (Send_DomCom(IP, ConfuIPP, dTyp, dSNr8, dDesc, Befehl, -2, 2, False, DeviceMsg)) Then
                TempMsg = "ERROR " & Format2(DTmp, DeviceMsg)
                AddList(TempMsg)
            Else
                ' Both values are logged in seconds by dividing by 1024.
                TempMsg = Translation.Translate("Alive-Intervall") & " = " & (Intervall / 1024) & " " & Translation.Translate("Sek.")
                AddList(">>>>: " & TempMsg)
                TempMsg = Translation.Translate("Alive-Offset") & " = " & (Offset / 1024) & " " & Translation.Translate("Sek.")
                AddList(">>>>: " & TempMsg)

                AddList(StringS("-", 150))

                Return True
            End If
        End If

    End Function

End Class
