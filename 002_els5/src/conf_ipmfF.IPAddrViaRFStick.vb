' Reads a card serial from a configuration string or the database, compares it with the value the
' device returns, and writes it to the device only when the two differ and a serial is known; the
' second card method does the same with one entry chosen per device from a list. The third method
' sets shared keys on the IP device and the ACM-RFNM, reads their versions, makes sure both have
' routing entries, and stores type, serial, CPU id and keys in the database. Every device exchange
' goes through domcom1.Send_DomCom, either with empty address and port under an RF: tag or with
' the IP device's address and port under a UDP: tag. Each step is logged through AddList. The RFNM
' work depends on RFSTICK1's current RTI data, so the method snapshots it with Build_RTIData and
' switches between the IP device and the RFNM with Set_RTIData in a fixed order. Any Exit Function
' reached before the function value is assigned returns False.
Partial Friend Class conf_ipmfF
	Inherits System.Windows.Forms.Form

#Region "Defines"
#Region "Variable-Defines"

    'Neu:

#End Region
#End Region

#Region "Dim's"
#End Region

#Region "DeviceCommunication"

    ' MasterCard Daten holen und setzen.
    Private Function SetDevice_SpecialCard_01(ByVal dTyp As String,
                                            ByVal dSNr8 As String,
                                            ByVal dDesc As String,
                                            ByRef ConfigMsg As String) As Boolean

        Dim Result As Boolean
        Dim lDevCommand As String

        Dim C_VC As String
        Dim Valid As Boolean
        Dim stgX As String
        Dim stg1 As String
        Dim stg2 As String
        Dim stg3 As String
        Dim stg4 As String
        Dim stg5 As String
        Dim stg9 As String
        Dim DatLen As String
        Dim SpCard As String
        Dim ZeroFill As String
        Dim RecBuf As String

        Dim MasterCardSNr As String
        Dim getMasterCardSNr As String

        ' The function value is never set on the early exits, so each Exit Function before an
        ' assignment returns False.
        RecBuf = "" : getMasterCardSNr = ""

        ' Both the code and the trailing length byte depend on IsELSTW; the write command below
        ' places them around the serial.
        If IsELSTW = True Then
            SpCard = "01" : DatLen = "80"
        Else
            SpCard = "47" : DatLen = "A0"
        End If
        ' immer "000000"
        ZeroFill = StringS("0", 6)
        '--------------------------------------------------------------------------------------------
        ' Karte aus Config holen.
        '--------------------------------------------------------------------------------------------
        If IsELSTW = True Then
            ' A True Valid from the configuration read ends the method with False; only the flag
            ' is checked, not the text.
            C_VC = Read_VarConfig("VC_C1", Valid)
            If Valid Then
                Exit Function
            End If
            ' The ELSTW configuration string must be a non-empty multiple of 20 characters;
            ' otherwise no serial is expected and the compare with the device reply cannot match.
            If C_VC = "" OrElse C_VC.Length Mod 20 <> 0 Then
                MasterCardSNr = ""
            Else
                ' The serial is characters 3 to 10 padded with six zeros to the 14 characters
                ' compared against the device reply. Example: "AB12345678" & "000000000" & "0"
                ' gives MasterCardSNr "12345678000000", and because characters 11 to 19 are all
                ' zeros the displayed value becomes "AB.12345678".
                MasterCardSNr = Mid(C_VC, 3, 8) & ZeroFill
                getMasterCardSNr = Mid(C_VC, 11, 9) : If getMasterCardSNr = StringS("0", 9) Then getMasterCardSNr = Mid(C_VC, 1, 2) & "." & Mid(C_VC, 3, 8)

                ' A card stored in the database for this device overrides the configuration value:
                ' DX_I5 of the device row gives a StammNr, and three fields of that Stamms row are
                ' read into one string.
                stgX = "DX_I5"
                stg1 = "where DeviceNr=" & device.DeviceNr
                stg2 = Get_Field("quadalin.Devices", stgX, stg1, Valid, False)
                ' As with the configuration read, a True Valid here aborts with False.
                If Valid Then Exit Function
                If stg2 <> "" Then
                    stgX = "TransponderTyp"
                    stg3 = "TransponderSNr"
                    stg4 = "KartenNr" : stg1 = "where StammNr=" & stg2
                    stg2 = Get_Fields("quadalin.Stamms", stgX, stg3, stg4, stg1, Valid)
                    If Valid Then Exit Function
                    If stg2 <> "" Then
                        ' A result shorter than 10 characters, or one not starting with F2, leaves
                        ' the configuration serial in place.
                        If stg2.Length < 10 Then
                        Else
                            If Mid(stg2, 1, 2) <> "F2" Then
                            Else
                                ' From a database value the serial is characters 3 to 10 plus six
                                ' zeros, and everything after character 10 is displayed, without
                                ' the all-zero substitution used for the configuration value.
                                MasterCardSNr = Mid(stg2, 3, 8) & ZeroFill
                                getMasterCardSNr = Mid(stg2, 11)
                            End If
                        End If
                    End If
                End If
            End If

        Else
            C_VC = Read_VarConfig("VC_C2", Valid)
            If Valid Then
                Exit Function
            End If
            ' The non-ELSTW string must be a non-empty multiple of 30; its characters 3 to 16
            ' already form the full 14-character serial, so no zero padding is added.
            If C_VC = "" OrElse C_VC.Length Mod 30 <> 0 Then
                MasterCardSNr = ""
            Else
                MasterCardSNr = Mid(C_VC, 3, 14)
                ' The displayed value is everything from character 17 on. Only when that is
                ' exactly 14 zeros (a 30-character string) is it replaced by prefix and serial.
                ' Example: "CD" & "11223344556677" & fourteen zeros shows "CD.11223344556677".
                getMasterCardSNr = Mid(C_VC, 17) : If getMasterCardSNr = StringS("0", 14) Then getMasterCardSNr = Mid(C_VC, 1, 2) & "." & Mid(C_VC, 3, 14)
            End If

        End If

        '--------------------------------------------------------------------------------------------

        If IsRFIPConfig = True Then
            ' The RF case passes empty address and port to Send_DomCom and logs with no prefix;
            ' the UDP case passes the device IP and port and prefixes each log line with the local
            ' and remote endpoint.
            stg1 = "RF:" : stg2 = "" : stg3 = "" : stg4 = ""
        Else
            stg1 = "UDP:" : stg2 = IPDevice.IP_Addr : stg3 = CStr(UDP_DevicePort) : stg4 = LocalHostIP & " -> " & stg2 & ":" & stg3 & " - "
        End If

        ' MasterCard Daten holen.
        stgX = using2S("(# Get <#> MasterCard data)", stg1, dDesc)
        lDevCommand = stg4 & stgX
        AddList(lDevCommand, False)
        stg9 = "]6*"
        stg5 = "01"
        ' The read request carries the data 01 at address 1, and the device's answer lands in
        ' RecBuf.
        domcom1.domcom5e.Set_DataHexBuf(stg5)
        domcom1.domcom5e.Set_DataAddr(1, -1)
        Result = domcom1.Send_DomCom(stg2, stg3, dTyp, dSNr8, dDesc, stg9, -2, 2, False, RecBuf)
        ' A failed read logs the error and falls through to the end, so the method returns False
        ' without writing.
        If Result = False Then
            lDevCommand = "ERROR " & Format2(stgX, RecBuf)
            AddList(lDevCommand, False)
        Else
            ' Only a 22-character reply is compared; its characters 7 to 20 hold the value matched
            ' against MasterCardSNr. Any other length is reported as no card in the device and
            ' leads on to the write path.
            If RecBuf.Length = 22 Then
                ' Equal values mean the device already holds the expected card, so the method
                ' returns True without sending the write.
                If MasterCardSNr <> "" AndAlso Mid(RecBuf, 7, 14) = MasterCardSNr Then
                    lDevCommand = "MasterCard = " & getMasterCardSNr
                    lDevCommand = lDevCommand & " -> " & LG(9)
                    AddList(lDevCommand, False)
                    lDevCommand = StringS("-", 150)
                    AddList(lDevCommand, False)
                    ' OK ... unchanged and OK
                    SetDevice_SpecialCard_01 = True
                    Exit Function
                Else
                    lDevCommand = ">>>> MasterCard = " & getMasterCardSNr
                    AddList(lDevCommand, False)
                End If
            Else
                lDevCommand = ">>>> MasterCard not found in device.!"
                AddList(lDevCommand, False)
            End If
            '-------------------------------------------------------------------------------------------
            If MasterCardSNr = "" Then
                ' With no expected serial nothing can be written; this still counts as success and
                ' returns True.
                lDevCommand = ">>>> MasterCard not found in database.!"
                AddList(lDevCommand, False)
                SetDevice_SpecialCard_01 = True
                Exit Function
            Else
                stgX = using2S("(# Set <#> MasterCard data)", stg1, dDesc)
                lDevCommand = stg4 & stgX
                AddList(lDevCommand, False)
                stg9 = "\6*"
                ' The write payload is 0101, the IsELSTW code, the 14-character serial and the
                ' trailing byte, 22 hex characters in all; for example, ELSTW with serial
                ' 12345678000000 gives 0101011234567800000080.
                stg5 = "0101" & SpCard & MasterCardSNr & DatLen
                domcom1.domcom5e.Set_DataHexBuf(stg5)
                ' The write starts at address 11, while the read used address 1.
                domcom1.domcom5e.Set_DataAddr(11, -1)
                Result = domcom1.Send_DomCom(stg2, stg3, dTyp, dSNr8, dDesc, stg9, -2, 2, False, RecBuf)
                ' A failed write only logs, then reaches the end and returns False.
                If Result = False Then
                    lDevCommand = "ERROR " & Format2(stgX, RecBuf)
                    AddList(lDevCommand, False)
                Else
                    lDevCommand = ">>>> MasterCard = " & getMasterCardSNr
                    AddList(lDevCommand, False)
                    stgX = "MasterCard <#>"
                    lDevCommand = using1S(stgX, dDesc) & " -> " & getMasterCardSNr
                    ' Only a successful write adds a line to ConfigMsg; the unchanged and
                    ' not-in-database cases leave it as passed in.
                    ConfigMsg = AddByVbCrLf(ConfigMsg, lDevCommand)
                    lDevCommand = StringS("-", 150)
                    AddList(lDevCommand, False)
                    SetDevice_SpecialCard_01 = True
                    Exit Function
                End If
            End If
        End If

    End Function

    ' RFOnlineCard Daten holen und setzen.
    Private Function SetDevice_SpecialCard_08(ByVal dTyp As String,
                                            ByVal dSNr8 As String,
                                            ByVal dDesc As String,
                                            ByRef ConfigMsg As String) As Boolean

        Dim Result As Boolean
        Dim lDevCommand As String

        Dim C_VC As String
        Dim Valid As Boolean
        Dim stgX As String
        Dim stg1 As String
        Dim stg2 As String
        Dim stg3 As String
        Dim stg4 As String
        Dim stg5 As String
        Dim stg9 As String
        Dim DatLen As String
        Dim SpCard As String
        Dim ZeroFill As String
        Dim RecBuf As String

        Dim MasterCardSNr As String
        Dim getMasterCardSNr As String

        ' valMember counts the fixed-width entries in the configuration string, and lvalMember is
        ' the 1-based entry chosen for this device.
        Dim valMember As Integer
        Dim lvalMember As Integer

        Dim lTAPNr As String
        Dim stg1X As String
        Dim stg2X As String

        ' As in SetDevice_SpecialCard_01, early exits return False because the function value is
        ' not yet assigned.
        RecBuf = "" : getMasterCardSNr = ""

        If IsELSTW = True Then
            SpCard = "01" : DatLen = "80"
        Else
            SpCard = "47" : DatLen = "A0"
        End If
        ' immer 000000
        ZeroFill = StringS("0", 6)

        '--------------------------------------------------------------------------------------------
        ' RFOnlineCard aus Config holen.
        '--------------------------------------------------------------------------------------------
        If IsELSTW = True Then
            ' Unlike the single-card method, this string may hold several 20-character entries,
            ' and one of them is picked per device.
            C_VC = Read_VarConfig("VC_C5", Valid)
            If Valid Then
                Exit Function
            End If
            If C_VC = "" OrElse C_VC.Length Mod 20 <> 0 Then
                MasterCardSNr = ""
            Else
                ' A 60-character string gives valMember 3.
                valMember = C_VC.Length \ 20
                '
                stg1X = "DX_S5"
                stg2X = WhereDeviceNr(device.DeviceNr)
                stg1 = Get_Field("quadalin.Devices", stg1X, stg2X, Valid, False)
                If Valid Then Exit Function
                ' An empty DX_S5 selects the first entry; a True Valid from the lookup ends the
                ' method with False.
                If stg1 = "" Then stg1 = "1"
                lvalMember = valI(stg1, True)

                ' An index outside 1 to valMember, including zero or negative values, leaves no
                ' expected serial and leads to the not-in-database outcome.
                Select Case lvalMember
                    Case 1 To valMember
                        ' Entry n starts at (n - 1) * 20 + 1, so entry 2 of a 60-character string
                        ' is characters 21 to 40. Within the entry the layout matches the
                        ' single-card case: serial from characters 3 to 10 plus six zeros, display
                        ' from 11 to 19.
                        lTAPNr = Mid(C_VC, (lvalMember - 1) * 20 + 1, 20)
                        MasterCardSNr = Mid(lTAPNr, 3, 8) & ZeroFill
                        getMasterCardSNr = Mid(lTAPNr, 11, 9) : If getMasterCardSNr = StringS("0", 9) Then getMasterCardSNr = Mid(lTAPNr, 1, 2) & "." & Mid(lTAPNr, 3, 8)

                    Case Else
                        MasterCardSNr = ""

                End Select

            End If

        Else
            C_VC = Read_VarConfig("VC_C6", Valid)
            If Valid Then
                Exit Function
            End If
            If C_VC = "" OrElse C_VC.Length Mod 30 <> 0 Then
                MasterCardSNr = ""
            Else
                ' The same selection works with 30-character entries; for example, entry 3 begins
                ' at character 61.
                valMember = C_VC.Length \ 30
                '
                stg1X = "DX_S5"
                stg2X = WhereDeviceNr(device.DeviceNr)
                stg1 = Get_Field("quadalin.Devices", stg1X, stg2X, Valid, False)
                If Valid Then Exit Function
                If stg1 = "" Then stg1 = "1"
                lvalMember = valI(stg1, True)

                Select Case lvalMember
                    Case 1 To valMember
                        lTAPNr = Mid(C_VC, (lvalMember - 1) * 30 + 1, 30)
                        MasterCardSNr = Mid(lTAPNr, 3, 14)
                        ' The displayed value is characters 17 to 30 of the entry; if they are all
                        ' zeros, prefix and serial are shown instead.
                        getMasterCardSNr = Mid(lTAPNr, 17) : If getMasterCardSNr = StringS("0", 14) Then getMasterCardSNr = Mid(lTAPNr, 1, 2) & "." & Mid(lTAPNr, 3, 14)

                    Case Else
                        MasterCardSNr = ""

                End Select

            End If

        End If

        '--------------------------------------------------------------------------------------------

        If IsRFIPConfig = True Then
            stg1 = "RF:" : stg2 = "" : stg3 = "" : stg4 = ""
        Else
            stg1 = "UDP:" : stg2 = IPDevice.IP_Addr : stg3 = CStr(UDP_DevicePort) : stg4 = LocalHostIP & " -> " & stg2 & ":" & stg3 & " - "
        End If

        ' RFOnlineCard Daten holen.
        stgX = using2S("(# Get <#> RFOnlineCard data)", stg1, dDesc)
        lDevCommand = stg4 & stgX
        AddList(lDevCommand, False)
        stg9 = "]6*"
        ' The read sends data 08 instead of 01; otherwise the compare and write logic below
        ' follows SetDevice_SpecialCard_01.
        stg5 = "08"
        domcom1.domcom5e.Set_DataHexBuf(stg5)
        domcom1.domcom5e.Set_DataAddr(1, -1)
        Result = domcom1.Send_DomCom(stg2, stg3, dTyp, dSNr8, dDesc, stg9, -2, 2, False, RecBuf)
        If Result = False Then
            lDevCommand = "ERROR " & Format2(stgX, RecBuf)
            AddList(lDevCommand, False)
        Else
            ' A 22-character reply whose characters 7 to 20 equal the selected serial ends with
            ' True and no write.
            If RecBuf.Length = 22 Then
                If MasterCardSNr <> "" AndAlso Mid(RecBuf, 7, 14) = MasterCardSNr Then
                    lDevCommand = "RFOnlineCard = " & getMasterCardSNr
                    lDevCommand = lDevCommand & " -> " & LG(9)
                    AddList(lDevCommand, False)
                    lDevCommand = StringS("-", 150)
                    AddList(lDevCommand, False)
                    ' OK ... unchanged and OK
                    SetDevice_SpecialCard_08 = True
                    Exit Function
                Else
                    lDevCommand = ">>>> RFOnlineCard = " & getMasterCardSNr
                    AddList(lDevCommand, False)
                End If
            Else
                lDevCommand = ">>>> RFOnlineCard not found in device.!"
                AddList(lDevCommand, False)
            End If
            '-------------------------------------------------------------------------------------------
            If MasterCardSNr = "" Then
                ' An empty serial, including one caused by an out-of-range index, is reported as
                ' missing from the database and still returns True.
                lDevCommand = ">>>> RFOnlineCard not found in database.!"
                AddList(lDevCommand, False)
                SetDevice_SpecialCard_08 = True
                Exit Function
            Else
                stgX = using2S("(# Set <#> RFOnlineCard data)", stg1, dDesc)
                lDevCommand = stg4 & stgX
                AddList(lDevCommand, False)
                stg9 = "\6*"
                ' The payload is 0108, the IsELSTW code, the 14-character serial and the trailing
                ' byte, again 22 hex characters, written from address 11.
                stg5 = "0108" & SpCard & MasterCardSNr & DatLen
                domcom1.domcom5e.Set_DataHexBuf(stg5)
                domcom1.domcom5e.Set_DataAddr(11, -1)
                Result = domcom1.Send_DomCom(stg2, stg3, dTyp, dSNr8, dDesc, stg9, -2, 2, False, RecBuf)
                ' A failed write logs and falls out with False.
                If Result = False Then
                    lDevCommand = "ERROR " & Format2(stgX, RecBuf)
                    AddList(lDevCommand, False)
                Else
                    lDevCommand = ">>>> RFOnlineCard = " & getMasterCardSNr
                    AddList(lDevCommand, False)
                    stgX = "RFOnlineCard <#>"
                    lDevCommand = using1S(stgX, dDesc) & " -> " & getMasterCardSNr
                    ' ConfigMsg gains a line only when a write succeeded.
                    ConfigMsg = AddByVbCrLf(ConfigMsg, lDevCommand)
                    lDevCommand = StringS("-", 150)
                    AddList(lDevCommand, False)
                    SetDevice_SpecialCard_08 = True
                    Exit Function
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Pairs the ACM-RFNM with the IP device (XDEV): sets shared keys on both, finds or creates
    ''' their routing entries, and writes CPU id, shared key and type/serial to the database.
    ''' Returns True only after the full sequence; every Exit Function that does not set the result
    ''' returns False. DallevexPara serves as a fallback source of RFNM type and serial and is
    ''' refreshed from device.DallevexPara after each database write.
    ''' </summary>
    Private Function SetDevice_IPAddrViaRFStick(ByRef DallevexPara As String,
                                                ByRef IpAddrChanged As Boolean,
                                                ByRef ConfigMsg As String) As Boolean

        Dim i As Integer
        Dim New_RFNM As Boolean
        Dim OK As Boolean
        Dim valid As Boolean
        Dim RecBufV As String
        Dim RecBuf As String
        Dim KoppelRecBuf As String

        Dim BC_XDEV As Boolean
        Dim BC_XDEV_New As Boolean

        Dim stg1 As String
        Dim stg2 As String
        Dim stg3 As String
        Dim stg4 As String
        Dim stg5 As String
        Dim stg6 As String
        Dim stg9 As String
        Dim stgX As String
        Dim lDevCommand As String

        Dim new_RFNM_DEVTYP As String
        Dim new_RFNM_DEVSNR As String
        Dim new_RFNM_DEVTS As String
        Dim XDEV_ctl_2X As Integer
        Dim new_ACM_XDEV_KEY As String
        ' Search_DeviceRoutingInfo sets these flags; a False value leads to a routing write with
        ' 255 further down.
        Dim setback_RFNM As Boolean
        Dim setback_XDEV As Boolean
        ' Holds the routing number found for the RFNM, which is reused to rewrite its entry after
        ' a new XDEV entry has been written.
        Dim retRoutingNr As Integer
        Dim retDeviceAddr As Integer
        Dim CreSharedKey As Boolean
        '
        Dim BC_RFNM_Data As Boolean
        Dim RecRoutingInfo As String
        '
        Dim majVers As Integer
        Dim minVers As Integer

        ' RecBufV is reused for the version reads of both the IP device and the RFNM over empty
        ' address and port.
        RecBufV = ""

        ' first search ACM-RFNM
        If Not AcmRFNM_Assigned Then SetDevice_IPAddrViaRFStick = False : Exit Function
        ' Without a broadcast from the device given by DeviceTyp2 and DeviceSNr, the whole block
        ' is skipped and the method returns False.
        If RFSTICK1.Handle_DeviceBroadcast2(DeviceTyp2, DeviceSNr, "", False) Then

            ' The broadcast is copied out of domcom1.xBroadcastData because that same buffer is
            ' copied again for the RFNM after the alive requests.
            bcData_XDEV = RFSTICK1.Copy_BroadcastData(domcom1.xBroadcastData)

            ' search BroadCastMessages XDEV (Adr_10_C0 = 1..255) 
            If bcData_XDEV._10_NONCE = 1 Then
                ' Only a nonce value of 1 counts as usable XDEV broadcast data. This decides
                ' whether a key is derived now, and later whether the XDEV rebroadcast, UDP
                ' version read and 254 routing write are skipped.
                BC_XDEV = True
            Else
                BC_XDEV = False
            End If

            ' search common secret key for XDEV device
            If BC_XDEV = True Then
                ' The shared key is built from the device public key in the broadcast and
                ' SM_PrivateKey_X, then registered with RFSTICK1 together with the broadcast
                ' counter; KoppelRecBuf keeps it for the database write below.
                KoppelRecBuf = domcom1.domcom5e.Create_SharedFromPublicAndPrivateKey(bcData_XDEV._04_KEY_DEV_PUB, SM_PrivateKey_X)
                RFSTICK1.Set_CryptedService5e(DeviceTyp2, DeviceSNr, KoppelRecBuf, True, bcData_XDEV._06_CNT_SM_DL)
            Else
                KoppelRecBuf = ""
            End If


            stgX = "ENiQ ACM RF NetManager"
            ' RTI_PublicKey32 is set before every PRO_SetSharedKey call in this method; a False
            ' result from that call ends the method with False.
            domcom1.domcom5e.RTI_PublicKey32 = stgX
            If domcom1.PRO_SetSharedKey(DeviceTyp, DeviceSNr, RFNM_DESC, CreSharedKey, False, True) Then

                stg1 = "RF:"
                stg2 = ""
                stg3 = ""
                stg4 = ""
                stgX = using2S("(# Get <#> version data)", stg1, DeviceDesc)
                lDevCommand = stg4 & stgX
                AddList(lDevCommand, False)
                stg9 = "U*"
                domcom1.domcom5e.Set_DataAddr(0, -1)
                ' This version read passes empty address and port, the same arguments the card
                ' methods use under their RF: tag.
                OK = domcom1.Send_DomCom(stg2, stg3, DeviceTyp, DeviceSNr, DeviceDesc, stg9, -2, 2, False, RecBufV)
                If OK = False Then
                    lDevCommand = "ERROR " & Format2(stgX, RecBufV)
                    AddList(lDevCommand, False)
                    SetDevice_IPAddrViaRFStick = False
                    Exit Function
                Else
                    majVers = 0 : minVers = 0
                    ' Build_Version returns the text for the log and, through its ByRef arguments,
                    ' the major and minor numbers; only the major number is logged.
                    stg5 = Build_Version(RecBufV, majVers, minVers)
                    lDevCommand = ">>>> " & stg5 & " / Revision: " & CStr(majVers)
                    AddList(lDevCommand, False)
                    AddList(StringS("-", 150), False)

                    If BC_XDEV Then
                        ' The stored value is CPU id followed by the shared key. The database
                        ' write is skipped when device.ProCPUSharedKey already holds exactly that,
                        ' so repeated runs don't rewrite it.
                        new_ACM_XDEV_KEY = bcData_XDEV._03_CPU_ID & KoppelRecBuf
                        If device.ProCPUSharedKey = new_ACM_XDEV_KEY Then
                        Else
                            If Not Write_CPUidAndSharedKey(bcData_XDEV._03_CPU_ID, KoppelRecBuf, False) Then
                                SetDevice_IPAddrViaRFStick = False : Exit Function
                            End If
                            device.ProCPUSharedKey = new_ACM_XDEV_KEY
                            CPUidAndSharedKey_Changed = True
                        End If
                    End If

                    ' Suche ACM-RFNM Devicedaten
                    stgX = using2S("(# Get <#> ACM-RFNM routing data)", stg1, DeviceDesc)
                    lDevCommand = stg4 & stgX
                    AddList(lDevCommand, False)
                    ' i starts at 1 and is incremented before the first send, so routing entries
                    ' are read from index 2 upward, with each index sent as two hex digits in the
                    ' data.
                    i = 1
                    Do
                        i += 1
                        stg9 = "L2*"
                        retDeviceAddr = -1
                        RecBuf = ""
                        domcom1.domcom5e.Set_DataAddr(1, -1)
                        domcom1.domcom5e.Set_DataHexBuf(hex0(i, 2))
                        ' The loop ends on a failed read, on an entry whose first two characters
                        ' are 00, or on an entry whose type equals RFNM_TYP; i has no other upper
                        ' bound.
                        OK = domcom1.Send_DomCom(stg2, stg3, DeviceTyp, DeviceSNr, DeviceDesc, stg9, -2, 2, False, RecBuf)
                        If OK = False Then
                            lDevCommand = Format2(using1I("Error reading routing(#) data", i), DeviceDesc)
                            AddList(lDevCommand, False)
                            SetDevice_IPAddrViaRFStick = False
                            Exit Function
                        Else
                            ' An 00 entry jumps past the assignment of retDeviceAddr, which stays
                            ' -1, with New_RFNM still False, so the fallbacks below apply.
                            ' Example: index 2 holds another type and index 3 starts with
                            ' RFNM_TYP, so the loop stops with retDeviceAddr 3.
                            If Mid(RecBuf, 1, 2) = "00" Then GoTo MK_1
                            New_RFNM = (Mid(RecBuf, 1, 2) = RFNM_TYP)
                        End If
                    Loop Until New_RFNM = True
                    retDeviceAddr = i
MK_1:
                    ' The RFNM is taken from its entry in the device routing table, else from the
                    ' first 10 characters of DallevexPara (2 type, 8 serial), else from a database
                    ' lookup by the device IP address.
                    If New_RFNM = True Then
                        new_RFNM_DEVTYP = Mid(RecBuf, 1, 2)
                        new_RFNM_DEVSNR = Mid(RecBuf, 3, 8)
                        new_RFNM_DEVTS = new_RFNM_DEVTYP & "." & new_RFNM_DEVSNR
                        lDevCommand = using2S("Routing entry ACM-RFNM: # found on index: #", new_RFNM_DEVTS, CStr(retDeviceAddr))
                        AddList(lDevCommand, False)

                    ElseIf DallevexPara.Length >= 10 Then

                        ' This fallback is taken only when the table search found nothing and
                        ' DallevexPara has at least 10 characters.
                        new_RFNM_DEVTYP = Mid(DallevexPara, 1, 2)
                        new_RFNM_DEVSNR = Mid(DallevexPara, 3, 8)
                        new_RFNM_DEVTS = new_RFNM_DEVTYP & "." & new_RFNM_DEVSNR
                        lDevCommand = using1S("Routing entry ACM-RFNM: # found in database", new_RFNM_DEVTS)
                        AddList(lDevCommand, False)
                    Else
                        ' The lookup type depends on IsELSTW, but on success the type kept is
                        ' RFNM_TYP, not the looked-up one.
                        If IsELSTW Then
                            new_RFNM_DEVTYP = "2D"
                        Else
                            new_RFNM_DEVTYP = "6D"
                        End If
                        new_RFNM_DEVSNR = Get_AcmRFNM_DeviceSNr(new_RFNM_DEVTYP, device.IP_Adresse, valid)
                        ' A True valid from the lookup ends the method with False, as does an
                        ' empty serial below.
                        If valid Then Exit Function

                        If new_RFNM_DEVSNR = "" Then
                            RecBuf = using1S("Routing entry ACM-RFNM: # not found.!", RFNM_TYP & ".????????")
                            lDevCommand = "ERROR " & Format2(stgX, RecBuf)
                            AddList(lDevCommand, False)
                            RecBuf = "Data of the 'RFOnlineCard' not taken over.?"
                            AddList(RecBuf, False)
                            Exit Function
                        Else
                            new_RFNM_DEVTYP = RFNM_TYP
                            new_RFNM_DEVTS = new_RFNM_DEVTYP & "." & new_RFNM_DEVSNR
                            lDevCommand = using1S("Routing entry ACM-RFNM: # found in database", new_RFNM_DEVTS)
                            AddList(lDevCommand, False)
                        End If
                    End If
                    AddList(StringS("-", 150), False)

                    ' This snapshot of RFSTICK1's RTI data still holds the XDEV state. It is
                    ' restored once the RFNM has been handled, before the XDEV steps run.
                    rtiData_XDEV = RFSTICK1.Build_RTIData()

                    ' read ACM-RFNM
                    stgX = using1S("(# Get <ACM-RFNM> alive data)", stg1)
                    lDevCommand = stg4 & stgX
                    AddList(lDevCommand, False)
                    ' stg6 is 24 zeros and is passed to both alive requests.
                    stg6 = StringS("0", 24)
                    If domcom1.RF_OnlineChannel <> 0 Then
                        ' A non-zero online channel overrides the channel in the broadcast data
                        ' before the alive request.
                        domcom1.xBroadcastData._11_RF_CHANNEL = domcom1.RF_OnlineChannel
                    End If
                    ' The first alive request uses ANLAGEN_NR. If it succeeds but returns no
                    ' broadcast data, a second request uses FFFFFFFF. A failed request at either
                    ' step ends the method with False.
                    If RFSTICK1.Get_AliveRequest(CStr(ANLAGEN_NR), new_RFNM_DEVTYP, new_RFNM_DEVSNR, RFNM_DESC, False, False, stg6, BC_RFNM_Data) = False Then
                        lDevCommand = "ERROR " & stgX
                        AddList(lDevCommand, False)
                        Exit Function
                    Else
                        If BC_RFNM_Data = False Then
                            ' Try to open RFNM with UNLOCKED
                            If RFSTICK1.Get_AliveRequest("FFFFFFFF", new_RFNM_DEVTYP, new_RFNM_DEVSNR, RFNM_DESC, False, False, stg6, BC_RFNM_Data) = False Then
                                lDevCommand = "ERROR " & stgX
                                AddList(lDevCommand, False)
                                Exit Function
                            End If
                        End If
                        ' The RFNM broadcast is copied from domcom1.xBroadcastData after the alive
                        ' requests, separately from the earlier XDEV copy.
                        bcData_RFNM = RFSTICK1.Copy_BroadcastData(domcom1.xBroadcastData)
                        ' With broadcast data the RFNM key is derived and registered exactly as
                        ' for the XDEV. Without it KoppelRecBuf is empty, and a key is taken from
                        ' RTI_SharedKey32 after the 254 routing write below.
                        If BC_RFNM_Data = False Then
                            KoppelRecBuf = ""
                        Else
                            KoppelRecBuf = domcom1.domcom5e.Create_SharedFromPublicAndPrivateKey(bcData_RFNM._04_KEY_DEV_PUB, SM_PrivateKey_X)
                            RFSTICK1.Set_CryptedService5e(new_RFNM_DEVTYP, new_RFNM_DEVSNR, KoppelRecBuf, True, CLng(bcData_RFNM._06_CNT_SM_DL))
                        End If

                        stgX = "ENiQ ACM RF NetManager"
                        domcom1.domcom5e.RTI_PublicKey32 = stgX
                        If Not domcom1.PRO_SetSharedKey(new_RFNM_DEVTYP, new_RFNM_DEVSNR, RFNM_DESC, CreSharedKey, False, True) Then Exit Function

                        ' Get RFNM_local SOFTWARE VERSION
                        stgX = using2S("(# Get <#> version data)", stg1, RFNM_DESC)
                        lDevCommand = stg4 & stgX
                        AddList(lDevCommand, False)
                        ' OK to read date for this device
                        stg9 = "U*"
                        domcom1.domcom5e.Set_DataAddr(0, -1)
                        ' This version read addresses the RFNM by its new type and serial, again
                        ' with empty address and port.
                        OK = domcom1.Send_DomCom(stg2, stg3, new_RFNM_DEVTYP, new_RFNM_DEVSNR, RFNM_DESC, stg9, -2, 2, False, RecBufV)
                        If OK = False Then
                            lDevCommand = "ERROR " & Format2(stgX, RecBufV)
                            AddList(lDevCommand, False)
                            Exit Function
                        Else
                            majVers = 0 : minVers = 0
                            stg5 = Build_Version(RecBufV, majVers, minVers)
                            lDevCommand = ">>>> " & stg5 & " / Revision: " & CStr(majVers)
                            AddList(lDevCommand, False)
                            AddList(StringS("-", 150), False)

                            ' edit IPDevice.SerienNr.Value
                            IPDevice.Typ.Value = new_RFNM_DEVTYP
                            ' IPDevice now carries the RFNM's type, serial and description;
                            ' Version is fixed to 0000, and LabelNr gets the Build_Version string.
                            IPDevice.SerienNr.Value = new_RFNM_DEVSNR
                            IPDevice.Description = RFNM_DESC
                            IPDevice.Version.Value = "0000"
                            IPDevice.LabelNr = stg5

                            If BC_RFNM_Data = False Then
                                ' write into database $ copy data
                                If Not WriteIPDevice_TypSNr() Then SetDevice_IPAddrViaRFStick = False : Exit Function
                            Else
                                ' This form passes the derived key; the form above, used when no
                                ' broadcast data came back, passes no key.
                                If Not WriteIPDevice_TypSNr(False, KoppelRecBuf) Then SetDevice_IPAddrViaRFStick = False : Exit Function
                            End If

                            ' DallevexPara is refreshed from device after each database write, so
                            ' a later call can take the RFNM type and serial from it.
                            DallevexPara = device.DallevexPara

                            ' Type and serial are joined without a separator, 2 plus 8 characters.
                            AcmRFNM_TypSNr = new_RFNM_DEVTYP & new_RFNM_DEVSNR

                            ' ggf RoutingEntry für ACM reinschreiben (Typ 254)
                            If BC_RFNM_Data = False Then
                                ' Write dummy entry
                                If Not Write_RoutingInfo(254, False, 1, ConfigMsg) Then
                                    SetDevice_IPAddrViaRFStick = False
                                    Exit Function
                                Else
                                    ' After the 254 routing write, the RFNM counts as having
                                    ' broadcast data, and the key now in RTI_SharedKey32 is
                                    ' written to the database in a second WriteIPDevice_TypSNr
                                    ' call.
                                    BC_RFNM_Data = True
                                    KoppelRecBuf = domcom1.domcom5e.RTI_SharedKey32
                                    If Not WriteIPDevice_TypSNr(False, KoppelRecBuf) Then
                                        SetDevice_IPAddrViaRFStick = False
                                        Exit Function
                                    End If
                                    DallevexPara = device.DallevexPara

                                End If
                            End If
                            '-----------------------------------------------------------------------

                            RecRoutingInfo = ""
                            ' The RFNM routing search must succeed; if it fails, control falls to
                            ' the end and the method returns False. When it succeeds with
                            ' setback_RFNM False, an entry is written with 255 and the search is
                            ' repeated, so retRoutingNr and setback_RFNM reflect the new entry.
                            If Search_DeviceRoutingInfo(new_RFNM_DEVTYP, new_RFNM_DEVSNR, RFNM_DESC, 3, retRoutingNr, setback_RFNM, RecRoutingInfo) = True Then
                                If setback_RFNM = False Then
                                    ' Write dummy entry
                                    If Write_RoutingInfo(255, False, 1, ConfigMsg) = False Then
                                        SetDevice_IPAddrViaRFStick = False
                                        Exit Function
                                    Else
                                        If Search_DeviceRoutingInfo(new_RFNM_DEVTYP, new_RFNM_DEVSNR, RFNM_DESC, 3, retRoutingNr, setback_RFNM, RecRoutingInfo) = False Then
                                            SetDevice_IPAddrViaRFStick = False
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' The RFNM's RTI state is saved and the earlier XDEV state
                                ' restored; the two are swapped back below before the RFNM routing
                                ' entry is written.
                                rtiData_RFNM = RFSTICK1.Build_RTIData()
                                RFSTICK1.Set_RTIData(rtiData_XDEV)

                                ' With usable XDEV broadcast data, the rebroadcast, UDP version
                                ' read and 254 routing write are skipped.
                                If BC_XDEV = True Then GoTo MK_LABEL_1

                                ' Otherwise the XDEV broadcast is handled again, its shared key
                                ' set, its version read over UDP and a routing entry written with
                                ' 254 and True. The resulting RTI state replaces the earlier XDEV
                                ' snapshot.
                                If RFSTICK1.Handle_DeviceBroadcast2(DeviceTyp2, DeviceSNr, "", False) = False Then
                                    SetDevice_IPAddrViaRFStick = False
                                    Exit Function
                                Else

                                    ' get RFNM_local for ACM CPU config (schalter, meldeblock, etc. ..)
                                    stgX = "ENiQ ACM RF NetManager"
                                    domcom1.domcom5e.RTI_PublicKey32 = stgX
                                    '
                                    '---- XDEV ----------------------
                                    If domcom1.PRO_SetSharedKey(DeviceTyp, DeviceSNr, RFNM_DESC, CreSharedKey, False, True) = False Then
                                        Exit Function
                                    End If
                                    '---- XDEV ----------------------
                                    '
                                    stgX = using1S("(UDP: Get <#> version data)", DeviceDesc)
                                    ' Unlike the earlier reads, this one goes to IPDevice.IP_Addr
                                    ' and UDP_DevicePort, which the RFNM assignments above left
                                    ' unchanged.
                                    AddList(wsock.LocalIP & " -> " & IPDevice.IP_Addr & ":" & UDP_DevicePort & " - (" & stgX & ")", False)
                                    stg9 = "U*"
                                    RecBuf = ""
                                    domcom1.domcom5e.Set_DataAddr(0, -1)
                                    OK = domcom1.Send_DomCom(IPDevice.IP_Addr, CStr(UDP_DevicePort), DeviceTyp, DeviceSNr, DeviceDesc, stg9, -2, 2, False, RecBuf)
                                    If OK = False Then
                                        lDevCommand = "ERROR " & Format2(stgX, RecBuf)
                                        AddList(lDevCommand, False)
                                        SetDevice_IPAddrViaRFStick = False
                                        Exit Function
                                    End If
                                    stg5 = Build_Version(RecBuf, majVers, minVers)
                                    lDevCommand = ">>>> " & stg5 & " / Revision: " & CStr(majVers)
                                    AddList(lDevCommand, False)
                                    AddList(StringS("-", 150), False)
                                    If Write_RoutingInfo(254, True, 1, ConfigMsg) = False Then
                                        SetDevice_IPAddrViaRFStick = False
                                        Exit Function
                                    Else
                                        rtiData_XDEV = RFSTICK1.Build_RTIData()
                                        ' BC_XDEV_New records that a new XDEV entry was written,
                                        ' so the RFNM entry at retRoutingNr is rewritten below.
                                        BC_XDEV_New = True
                                    End If
                                End If
' Both paths arrive here with rtiData_XDEV set: either the snapshot taken before the alive
' request, or the one taken after the 254 write.
MK_LABEL_1:
                                ' write SERIAL_NO + SharedKey 
                                If Write_CPUidAndSharedKey(bcData_XDEV._03_CPU_ID, rtiData_XDEV.SharedKey, False) = False Then
                                    SetDevice_IPAddrViaRFStick = False
                                    Exit Function
                                Else
                                    CPUidAndSharedKey_Changed = True
                                End If
                                RecRoutingInfo = ""
                                ' The XDEV routing search passes 4 where the RFNM search passed 3.
                                ' If it fails, the method returns False.
                                If Search_DeviceRoutingInfo(DeviceTyp, DeviceSNr, DeviceDesc, 4, XDEV_ctl_2X, setback_XDEV, RecRoutingInfo) = True Then
                                    ' OrElse means the 255 write for the XDEV is sent only when
                                    ' setback_XDEV is False; a failed write skips the rest and
                                    ' returns False.
                                    If setback_XDEV = True OrElse Write_RoutingInfo(255, True, 1, ConfigMsg) Then
                                        rtiData_XDEV = RFSTICK1.Build_RTIData()
                                        ' The XDEV state is saved again and the RFNM state made
                                        ' current, so the RFNM routing writes that follow run with
                                        ' the RFNM's RTI data active.
                                        RFSTICK1.Set_RTIData(rtiData_RFNM)

                                        ' At most one RFNM routing write happens here: with 255 if
                                        ' its search reported setback_RFNM False, otherwise with
                                        ' retRoutingNr only when a new XDEV entry was written.
                                        If setback_RFNM = False Then
                                            If Write_RoutingInfo(255, False, 1, ConfigMsg) = False Then
                                                SetDevice_IPAddrViaRFStick = False
                                                Exit Function
                                            End If

                                        ElseIf BC_XDEV_New = True Then
                                            If Write_RoutingInfo(retRoutingNr, False, 1, ConfigMsg) = False Then
                                                SetDevice_IPAddrViaRFStick = False
                                                Exit Function
                                            End If
                                        End If
                                        ' Success requires this last database write with the
                                        ' RFNM's shared key; only then is DallevexPara refreshed
                                        ' and True returned. A failed write falls through to
                                        ' False.
                                        If WriteIPDevice_TypSNr(False, rtiData_RFNM.SharedKey) = False Then
                                        Else
                                            DallevexPara = device.DallevexPara
                                            SetDevice_IPAddrViaRFStick = True
                                            Exit Function
                                        End If
                                    End If
                                End If
                                '
                            End If
                        End If
                    End If
                End If
            End If

        End If


    End Function

#End Region

End Class
