Option Strict Off
Option Explicit On

Imports System.Threading

''' <summary>
''' The RF stick of the ELS V2/5e radio devices (STKCom2Dll, handed to domcom5e as RF_Object) and
''' the routing settings (RTI) of domcom5e: default and crypted service, alive request and the
''' broadcast data of the device. The stick's register cache is STKCOM_4's DestSyncWord and
''' DestRFChannel: one physical stick, held by one object at a time.
''' </summary>
Module RFSTICK1

    Public WithEvents stkcom2 As STKCom2.STKCom2Dll

    ' State of one broadcast wait (Wait_BroadcastPacket2), filled by stkcom2_DataReceived.
    Private bBroadcastData() As Byte
    Private RF_ReqBroadcastCPUid As String = ""
    Private RF_ReqDeviceTyp As String = ""
    Private RF_DataReceivedError As String = ""
    Private RF_SourceSyncWord As Integer
    Private RF_Command As Byte
    Private RF_DataReceived As Boolean

    ''' <summary>
    ''' Interface of the routing info: CPU hardware 3, then "FFFFFFFF" and the UDP device port as 4
    ''' hex digits, e.g. 47138 gives "FFFFFFFFB822".
    ''' </summary>
    Private Sub Set_Interface(ByVal DeviceTyp As String, ByVal DeviceSNr As String)
        DOMCOM1.domcom5e.RTI_Interface = CByte(3)
        DOMCOM1.domcom5e.RTI_InterfaceData6 = "FFFFFFFF" & hex0(MIFARE1.Get_UDP_DevicePort(), 4)
    End Sub

    ''' <summary>Plain service: no key, crypto, signature or nonce; source device 1/-1.</summary>
    Public Sub Set_DefaultService5e(ByVal DeviceTyp As String, ByVal DeviceSNr As String)
        With DOMCOM1.domcom5e
            .Set_SourceDevice(1, -1)
            .RTI_PublicKey32 = StringS("0", 64)
            .RTI_Crypto = &H0
            .RTI_Signature = &H0
            .RTI_NonceEnabled = False
            .RTI_AliveTime = 0
            .RTI_AutoIncrPacketCounter = False
        End With
        Set_Interface(DeviceTyp, DeviceSNr)
    End Sub

    ''' <summary>
    ''' Crypted service with the shared key. With nonce, encryption and signature are on and the
    ''' packet counter goes on from the device's value; without nonce, and when the last broadcast
    ''' was addressed to 01FFFFFFFF, the source device is -1 instead of ANLAGEN_NR.
    ''' </summary>
    Public Sub Set_CryptedService5e(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal SharedKey As String,
                                    ByVal NonceEnabled As Boolean, ByVal PacketCounter As Integer)
        With DOMCOM1.domcom5e
            .Set_SourceDevice(1, valHexStrI(ANLAGEN_NR))
            If (Not NonceEnabled) AndAlso (DOMCOM1.xBroadcastData._00_DEST_TYP_SNR = "01FFFFFFFF") Then
                .Set_SourceDevice(1, -1)
            End If
            .RTI_PublicKey32 = StringS("0", 64)
            .RTI_SharedKey32 = SharedKey
            .RTI_Crypto = If(NonceEnabled, 1, 0)
            .RTI_Signature = If(NonceEnabled, 1, 0)
            .RTI_NonceEnabled = NonceEnabled
            .RTI_PacketCounter = If(NonceEnabled, PacketCounter, 0)
            .RTI_AliveTime = 0
            .RTI_AutoIncrPacketCounter = NonceEnabled
        End With
        Set_Interface(DeviceTyp, DeviceSNr)
    End Sub

    ''' <summary>Puts back the send settings saved by Build_RTIData.</summary>
    Public Sub Set_RTIData(ByVal rtiData As CONSTS.RTIDataType)
        With DOMCOM1.domcom5e
            .Set_SourceDevice(rtiData.SourceTyp, rtiData.SourceSNr)
            .RTI_AliveTime = rtiData.AliveTime
            .RTI_Crypto = rtiData.Crypto
            .RTI_Signature = rtiData.Signature
            .RTI_NonceEnabled = rtiData.NonceEnabled
            .RTI_PacketCounter = rtiData.PacketCounter
            .RTI_AutoIncrPacketCounter = rtiData.AutoIncrPacketCounter
            .RTI_Interface = rtiData.IntFace
            .RTI_InterfaceData6 = rtiData.IntFaceData
            .RTI_PublicKey32 = rtiData.PublicKey
            .RTI_SharedKey32 = rtiData.SharedKey
        End With
    End Sub

    ''' <summary>Snapshot of the current send settings. Set_RTIData restores it.</summary>
    Public Function Build_RTIData() As CONSTS.RTIDataType
        Dim sourceTyp As Byte
        Dim sourceSnr As Integer
        Build_RTIData = Nothing
        Build_RTIData.Initialize()
        With DOMCOM1.domcom5e
            .Get_SourceDevice(sourceTyp, sourceSnr)
            Build_RTIData.SourceTyp = CStr(sourceTyp)
            Build_RTIData.SourceSNr = CStr(sourceSnr)
            Build_RTIData.AliveTime = .RTI_AliveTime
            Build_RTIData.Crypto = .RTI_Crypto
            Build_RTIData.Signature = .RTI_Signature
            Build_RTIData.NonceEnabled = .RTI_NonceEnabled
            Build_RTIData.PacketCounter = .RTI_PacketCounter
            Build_RTIData.AutoIncrPacketCounter = .RTI_AutoIncrPacketCounter
            Build_RTIData.IntFace = .RTI_Interface
            Build_RTIData.IntFaceData = .RTI_InterfaceData6
            Build_RTIData.PublicKey = .RTI_PublicKey32
            Build_RTIData.SharedKey = .RTI_SharedKey32
        End With
    End Function

    ''' <summary>A copy of the broadcast data (the structure's fields are plain values).</summary>
    Public Function Copy_BroadcastData(ByVal bcData1 As RFSTICK2.BroadcastDataType) As RFSTICK2.BroadcastDataType
        Return bcData1
    End Function

    ''' <summary>
    ''' The broadcast data of an alive request's answer, 122 hex characters: 1-10 type+serial,
    ''' 11-34 CPU ID, 35-98 public key, 99-100 routing, 101-108 and 109-116 DL/UL counters (low byte
    ''' first), then crypto, signature and nonce. Any other length gives the initialized, empty
    ''' structure, so callers test _02_DEVICE_TYP_SNR for "".
    ''' </summary>
    Public Function Build_BroadcastData(ByVal retinfo As String) As RFSTICK2.BroadcastDataType
        Dim bcData As RFSTICK2.BroadcastDataType = Nothing
        With bcData
            .Initialize(False)
            If retinfo.Length <> 122 Then Return bcData
            ._02_DEVICE_TYP_SNR = Mid$(retinfo, 1, 10)
            ._03_CPU_ID = Mid$(retinfo, 11, 24)
            ._04_KEY_DEV_PUB = Mid$(retinfo, 35, 64)
            ._05_ROUTING_NO = valHexStrI(Mid$(retinfo, 99, 2))
            ._06_CNT_SM_DL = MIFARE1.valH8ILoHi(Mid$(retinfo, 101, 8))
            ._07_CNT_SM_UL = MIFARE1.valH8ILoHi(Mid$(retinfo, 109, 8))
            ._08_CRYPTO = valHexStrI(Mid$(retinfo, 117, 2))
            ._09_SIGNATURE = valHexStrI(Mid$(retinfo, 119, 2))
            ._10_NONCE = valHexStrI(Mid$(retinfo, 121, 2))
        End With
        Return bcData
    End Function

    ''' <summary>Shared key of this system's private key and a device's public key.</summary>
    Public Function Get_SharedKey(ByVal DevicePublicKey As String) As String
        Return DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(DevicePublicKey, MIFARE1.SM_PrivateKey)
    End Function

    ''' <summary>
    ''' Alive request (B2*, command &amp;H62) in plain service from source SourceSNr: the answer
    ''' fills DOMCOM1.xBroadcastData (type+serial, CPU ID, public key, counters, crypto, nonce);
    ''' CPU_ID and NonceActive are set from it. With DC_ExecDirect, data already staged in
    ''' domcom5e's send buffer is saved and put back.
    ''' </summary>
    Public Function Get_AliveRequest(ByVal SourceSNr As String, ByVal DeviceTyp2 As String, ByVal DeviceSNr As String,
                                     ByVal DeviceDesc As String, ByVal DC_ExecDirect As Boolean, ByVal SendViaIP As Boolean,
                                     ByRef CPU_ID As String, ByRef NonceActive As Boolean) As Boolean
        Dim retinfo As String = ""
        Dim rc2 As Integer
        Dim bDLen As Byte
        Dim bDAddr As Integer
        Dim bData() As Byte = Nothing
        Dim devtyp As String = DeviceTyp2

        Set_DefaultService5e(DeviceTyp2, DeviceSNr)
        If SourceSNr <> "FFFFFFFF" Then DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(SourceSNr))

        If DC_ExecDirect Then
            DOMCOM1.domcom5e.Get_DataAddr(bDLen, bDAddr)
            If bDLen > 0 Then
                ReDim bData(bDLen - 1)
                DOMCOM1.domcom5e.Get_DataHexBuf(bDLen, bData)
            End If
        End If

        ' 2E and 2F (TWL-300/TWP-300) are addressed as 26; the answer gets the real type back.
        Select Case devtyp
            Case "2E", "2F"
                devtyp = "26"
        End Select

        ' il 3: the CPU id (24 zeros) is not sent as a filter. Types 24 and 63 answer over USB.
        DOMCOM1.domcom5e.Set_DataAddr(18, -1)
        DOMCOM1.domcom5e.Set_DataHexBuf(hex0(3, 2) & devtyp & DeviceSNr & StringS("0", 24))
        rc2 = DOMCOM1.domcom5e.Send_Command(valHexStrB(devtyp), valHexStrI(DeviceSNr), &H62, "B2*",
                                            If(DOMCOM1.domcom5e.RF_SendWithoutWOR, 2400, 800), False, SendViaIP, devtyp = "24" OrElse devtyp = "63", False, retinfo)

        If DC_ExecDirect Then
            DOMCOM1.domcom5e.Set_DataAddr(bDLen, -1)
            If bDLen > 0 Then DOMCOM1.domcom5e.Set_DataHexBuf(MIFARE1.ByteArrayToHexAscii(bData, False))
        End If

        If rc2 <> 0 OrElse retinfo.Length <> 122 Then
            DisplayDebug(using2S("AliveRequest # returned error code: # " & retinfo, DeviceDesc, CStr(rc2)), True)
            Return False
        End If

        Select Case DeviceTyp2
            Case "2E", "2F"
                Mid$(retinfo, 1, 2) = DeviceTyp2
        End Select
        Dim ch As Integer = DOMCOM1.xBroadcastData._11_RF_CHANNEL
        DOMCOM1.xBroadcastData = Build_BroadcastData(retinfo)
        DOMCOM1.xBroadcastData._11_RF_CHANNEL = ch

        CPU_ID = DOMCOM1.xBroadcastData._03_CPU_ID
        NonceActive = DOMCOM1.xBroadcastData._10_NONCE <> 0
        Return True
    End Function

    ''' <summary>
    ''' Tunes the stick (stkcom2) to the channel and sync word of a device: the register set
    ''' TW_REGSET47_0 with the sync word at 4/5 and the channel (0-11, else 3) at 14/15, then the PA
    ''' table of STKCOM_4.RF_PowerTx4. Nothing is written while channel and sync word are those
    ''' last written.
    ''' </summary>
    Public Function Set_RF_RegSet2(ByVal RFChannel As Integer, ByVal SyncWord As Integer, ByVal DeviceTyp2 As String) As Boolean
        Dim dwRes As UInteger
        If STKCOM_4.DestRFChannel = RFChannel AndAlso STKCOM_4.DestSyncWord = SyncWord Then Return True

        Dim regs(46) As Byte
        For i As Integer = 0 To 46
            regs(i) = valHexStrB(Mid(RFSTICK2.TW_REGSET47_0, 3 * i + 1, 2))
        Next
        regs(4) = CByte((SyncWord >> 8) And &HFF)
        regs(5) = CByte(SyncWord And &HFF)
        Dim ch As String = RFSTICK2.CHANNEL2(If(RFChannel >= 0 AndAlso RFChannel <= 11, RFChannel, 3))
        regs(14) = valHexStrB(Mid(ch, 1, 2))
        regs(15) = valHexStrB(Mid(ch, 3, 2))

        Dim pa(7) As Byte
        Dim pwr As Integer = MinI(MaxI(STKCOM_4.RF_PowerTx4, 0), 7)
        For i As Integer = 0 To 7
            pa(i) = valHexStrB(Mid(RFSTICK2.PATABLE8(pwr), 3 * i + 1, 2))
        Next

        If Not stkcom2.SetAllRegisterCC1101(regs, dwRes) Then
            Err.Raise(20000, , "Internal error: SetAllRegisterCC1101(...) returned error code: 0x" & hex0(CUInt32Int(dwRes), 8) & ".!")
        End If
        Thread.Sleep(50)
        If Not stkcom2.SetPATableCC1101(pa, dwRes) Then
            Err.Raise(20000, , "Internal error: SetPATableCC1101 returned error code: 0x" & hex0(CUInt32Int(dwRes), 8) & ".!")
        End If
        STKCOM_4.DestRFChannel = RFChannel
        STKCOM_4.DestSyncWord = SyncWord
        Return True
    End Function

    '=====================================================================================
    ' Broadcasts of the ELS V2/5e radio devices through the stick stkcom2 (the V4 devices of
    ' STKCOM_4 go through dalradex). Radio frame: count | 80 | PhyCtrl | seq | x | sync word
    ' (low byte first) | x | DIALOGS packet of the device (0-4 destination, 5-9 source = the
    ' device, then cmd 61 | LEN | broadcast data).
    '=====================================================================================

    ''' <summary>
    ''' Waits for the broadcast of DeviceTyp2/DeviceSNr (DeviceSNr "FFFFFFFF": any device of the
    ''' type, insert mode) and checks whom the device is paired with: any installation
    ''' (01FFFFFFFF), this one or none, with nonce unless IgnoreAuthentication. The broadcast data
    ''' stand in DOMCOM1.xBroadcastData.
    ''' </summary>
    Public Function Handle_DeviceBroadcast2(ByVal DeviceTyp2 As String, ByVal DeviceSNr As String, ByVal CPU_ID As String,
                                            Optional ByVal IgnoreAuthentication As Boolean = False) As Boolean
        Dim bIsDeviceInsert As Boolean = DeviceSNr = "FFFFFFFF"
        If CPU_ID.Length <> 24 Then CPU_ID = StringS("0", 24)

        Try
            If Not WaitForDeviceBroadcast2(DeviceTyp2, DeviceSNr, CPU_ID, False, bIsDeviceInsert) Then Return False
        Catch ex As Exception
            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "") : Return False
        End Try

        With DOMCOM1.xBroadcastData
            Dim BroadcastDeviceDescription As String = AddChr34(Mid(._02_DEVICE_TYP_SNR, 1, 2) & "." & Mid(._02_DEVICE_TYP_SNR, 3, 8))
            Dim BroadcastNonce As Boolean = (._10_NONCE = 1)
            If ._00_DEST_TYP_SNR = "01FFFFFFFF" Then Return True
            If ._00_DEST_TYP_SNR = "01" & str0(ANLAGEN_NR, 8) OrElse ._00_DEST_TYP_SNR = "01" & "00000000" Then
                If BroadcastNonce Or IgnoreAuthentication Then Return True
                MsgBox1(LG(1618), MsgBoxStyle.Exclamation, "")
                Return False
            End If
            'paired with another installation
            MsgBox1(using1S(LG(1602), BroadcastDeviceDescription) & vbNewLine & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8)), MsgBoxStyle.Exclamation, "")
        End With
        Return False
    End Function

    ''' <summary>
    ''' Opens the stick (dalradex is given up first), tunes it to the broadcast sync word &amp;HFFFF
    ''' and shows waitbroadcast2F until a broadcast of the device comes (WaitReset: up to 15 s,
    ''' while the device restarts). Then the stick is tuned to the device's channel and sync word
    ''' (the serial's last four hex digits, as Send_DomCom5 uses them).
    ''' </summary>
    Public Function WaitForDeviceBroadcast2(ByVal DeviceTyp2 As String, ByVal DeviceSNr As String, ByVal CPU_ID As String,
                                            Optional ByVal WaitReset As Boolean = False, Optional ByVal IsDeviceInsert As Boolean = False) As Boolean
        Dim bAbort As Boolean
        If STKCOM_4.dalradex IsNot Nothing Then
            STKCOM_4.dalradex.CleanUp() : STKCOM_4.dalradex = Nothing
        End If
        If stkcom2 Is Nothing Then
            stkcom2 = New STKCom2.STKCom2Dll()
            DOMCOM1.domcom5e.RF_Object = stkcom2
            STKCOM_4.DestSyncWord = &HD391
            STKCOM_4.DestRFChannel = -1
        End If
        If stkcom2.PortName = "" Then
            Dim USBName As String = ""
            If Not stkcom2.FindPortNameAndOpen(USBName) Then Err.Raise(vbObjectError + 200, , LG(1609))
            DisplayDebug2(using1S("USB RF-Stick found on #.!", USBName), Color.Blue, True)
        End If

        Set_RF_RegSet2(0, &HFFFF, DeviceTyp2)
        Dim dWaitTelegram As New waitbroadcast2F()
        dWaitTelegram.Icon_DeviceTyp = DeviceTyp2
        dWaitTelegram.Tag = If(WaitReset, "WAITRESET", "")
        If WaitReset Then dWaitTelegram.Broadcast_WaitTimeout = 15000
        dWaitTelegram.Broadcast_CPUid = CPU_ID
        dWaitTelegram.Broadcast_DeviceTyp = DeviceTyp2

        Dim Res As DialogResult = dWaitTelegram.ShowDialog()
        pause(20)
        Dim BroadcastDeviceSNr As String = DOMCOM1.xBroadcastData._02_DEVICE_TYP_SNR
        Dim RFChannel As Integer = DOMCOM1.xBroadcastData._11_RF_CHANNEL
        dWaitTelegram.Unload()
        If Res <> DialogResult.OK Then Return False

        Dim DeviceTyp As String = Mid(BroadcastDeviceSNr, 1, 2)
        Dim DeviceSerNr As String = Mid(BroadcastDeviceSNr, 3, 8)
        If BroadcastDeviceSNr <> DeviceTyp2 & DeviceSNr AndAlso Not IsDeviceInsert Then
            Dim GHdn_Desc As String = Get_GeraetDeviceDesc(DeviceTyp, DeviceSerNr, bAbort)
            If Not bAbort Then
                Dim BroadcastDeviceDescription As String = AddChr34(DeviceTyp & "." & DeviceSerNr)
                If GHdn_Desc <> "" Then BroadcastDeviceDescription = Format2(BroadcastDeviceDescription, GHdn_Desc)
                MsgBox1(LG(1610) & vbNewLine & vbNewLine & using2S(LG(1611), BroadcastDeviceDescription, AddChr34(DeviceTyp2 & "." & DeviceSNr)), MsgBoxStyle.Exclamation, "")
                DisplayDebug("Device type/serialno not identical.!", True)
            End If
            Return False
        End If
        Return Set_RF_RegSet2(RFChannel, valHexStrI(Right(DeviceSerNr, 4)), DeviceTyp)
    End Function

    ''' <summary>
    ''' Receives on stkcom2 for up to iMilliSeconds until a broadcast of a device of the types in
    ''' DeviceTyp (or with CPU_ID, unless that is 24 zeros) comes: its 10 address bytes and its
    ''' data (type+serial, CPU ID, public key, routing, counters, crypto, signature, nonce[,
    ''' channel]), with command and sync word. A single byte when none came or the wait was
    ''' cancelled; a broken packet sets PacketDataError. SyncwordError and UPGLENexadoError stay
    ''' False: the stick hands over only whole packets on the tuned sync word.
    ''' </summary>
    Public Function Wait_BroadcastPacket2(ByVal iMilliSeconds As Integer, ByVal CPU_ID As String, ByVal DeviceTyp As String,
                                          ByRef PacketDataError As Boolean, ByRef UPGLENexadoError As Boolean, ByRef SyncwordError As Boolean,
                                          ByRef iPacketSyncWord As Integer, ByRef bPacketCommand As Byte) As Byte()
        Dim checkReceiveStatus As UInteger
        PacketDataError = False
        UPGLENexadoError = False
        SyncwordError = False
        iPacketSyncWord = -1
        ReDim bBroadcastData(0)
        RF_DataReceived = False
        RF_DataReceivedError = ""
        RF_ReqBroadcastCPUid = CPU_ID
        RF_ReqDeviceTyp = DeviceTyp
        RF_SourceSyncWord = -1
        RF_Command = 255
        If Not stkcom2.StartReceiveThread(CIntUInt32(iMilliSeconds), False, False, checkReceiveStatus) Then
            Err.Raise(20000, , "STKCom2_StartReceiveThread() returned Error: 0x" & hex0(CUInt32Int(checkReceiveStatus), 8) & ".!")
        End If

        Dim t0 As Integer = Get_TickCount()
        Do While Not RF_DataReceived AndAlso Get_TickCount() - t0 < iMilliSeconds + 100
            Thread.Sleep(50)
            Application.DoEvents()
        Loop
        Select Case RF_DataReceivedError
            Case ""
            Case "20000005"
                Return bBroadcastData
            Case "20000006"
                stkcom2.CancelReceive(checkReceiveStatus)
                Return bBroadcastData
            Case "3000FFFF"
                PacketDataError = True
            Case Else
                Err.Raise(20000, , "STKCom2_RF_DataReceived() returned Error: 0x" & RF_DataReceivedError & ".!")
        End Select
        If Not stkcom2.CancelReceive(checkReceiveStatus) Then
            Err.Raise(20000, , "STKCom2_CancelReceive() returned Error: 0x" & hex0(CUInt32Int(checkReceiveStatus), 8) & ".!")
        End If
        iPacketSyncWord = RF_SourceSyncWord
        bPacketCommand = RF_Command
        Return bBroadcastData
    End Function

    Private Sub stkcom2_DataSend(ByVal dwRes As UInteger, ByVal bSendData() As Byte) Handles stkcom2.DataSend
        ' Raised when the stick has sent a frame; nothing to do here.
    End Sub

    ''' <summary>
    ''' A received frame (bRecvData1(0) = count): the device's DIALOGS packet is unpacked by
    ''' domcom5e in plain service, as seen from the packet's destination; domcom5e's settings are
    ''' put back. Packets of other devices and frames too short for a packet are passed over, and
    ''' the wait goes on.
    ''' </summary>
    Private Sub stkcom2_DataReceived(ByVal dwRes As UInteger, ByVal bProCmd As Byte, ByVal HandleReceivedPackets As Boolean,
                                     ByVal bRecvData1() As Byte, ByVal bRecvData2() As Byte) Handles stkcom2.DataReceived
        If dwRes <> 0 Then
            RF_DataReceivedError = hex0(CUInt32Int(dwRes), 8)
            RF_DataReceived = True
            Exit Sub
        End If
        Dim FrameLen As Integer = bRecvData1(0)
        If FrameLen < 7 + 31 Then Exit Sub
        Dim pkt(FrameLen - 8) As Byte
        Array.Copy(bRecvData1, 8, pkt, 0, pkt.Length)
        If bRecvData1(1) <> &H80 OrElse (bRecvData1(2) And 3) <> 0 Then
            bBroadcastData = pkt
            RF_DataReceivedError = "3000FFFF"
            RF_DataReceived = True
            Exit Sub
        End If
        Dim pktHex As String = MIFARE1.ByteArrayToHexAscii(pkt, False)

        Dim bakTyp As Byte, bakSNr As Integer
        Dim bCmd As Byte, bStat As Byte = &H80
        Dim data As String = ""
        Dim funcRes As Integer
        Dim rtiBak As CONSTS.RTIDataType = Build_RTIData()
        With DOMCOM1.domcom5e
            .Get_SourceDevice(bakTyp, bakSNr)
            .Set_SourceDevice(pkt(0), valHexStrI(Mid(pktHex, 3, 8)))
            .RTI_Crypto = 0 : .RTI_Signature = 0 : .RTI_NonceEnabled = False
            .DLL_Mode = 1
            funcRes = .Unpack_PacketData(pkt(5), valHexStrI(Mid(pktHex, 13, 8)), pktHex, bCmd, bStat, data)
            .DLL_Mode = 0
            Set_RTIData(rtiBak)
            .Set_SourceDevice(bakTyp, bakSNr)
        End With
        If funcRes <> 0 OrElse data = "" Then
            bBroadcastData = pkt
            RF_DataReceivedError = "3000FFFF"
            RF_DataReceived = True
            Exit Sub
        End If

        If RF_ReqBroadcastCPUid.Length = 24 AndAlso RF_ReqBroadcastCPUid <> StringS("0", 24) Then
            If Mid(data, 11, 24) <> RF_ReqBroadcastCPUid Then Exit Sub
        ElseIf RF_ReqDeviceTyp.Length > 0 Then
            If InStr(RF_ReqDeviceTyp, Mid(data, 1, 2)) = 0 Then Exit Sub
        End If
        data = Mid(pktHex, 1, 20) & data
        Dim bData(data.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bData.Length - 1
            bData(i) = valHexStrB(Mid(data, 2 * i + 1, 2))
        Next
        RF_SourceSyncWord = bRecvData1(6) * 256 + bRecvData1(5)
        RF_Command = bCmd
        bBroadcastData = bData
        RF_DataReceived = True
    End Sub

    '=====================================================================================
    ' Authentication: the device's CPU ID and the shared key of its public key and the
    ' private key of its master card (DX_I5) are stored in DX_C1.
    '=====================================================================================

    ''' <summary>
    ''' DX_C1 = CPU_ID &amp; SharedKey of the device; with a shared key, DX_I5 gets the master card of
    ''' the private key it was made with (MIFARE1.SM_PrivateKey).
    ''' </summary>
    Public Function Update_CPU_ID_PrivateKey_SharedKey(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal CPU_ID As String,
                                                       ByVal SharedKey As String, ByVal DoCommit As Boolean) As Boolean
        Dim DbError As Boolean
        Dim DeviceNr As Integer = DEVICE1.Get_DeviceNr(DeviceTyp, DeviceSNr, DbError)
        If DbError Then Return False
        If Not UpdateX_DeviceFeldX(DeviceNr, "DX_C1", CPU_ID & SharedKey, DoCommit) Then Return False
        If SharedKey = "" Then Return True
        Dim Master As String = MASTERCARD1.GetMasterCardIDForPrivateKey(MIFARE1.SM_PrivateKey)
        If String.IsNullOrEmpty(Master) Then Return True
        Return UpdateX_DeviceFeldX(DeviceNr, "DX_I5", Master, DoCommit)
    End Function

    Private Function Store_DeviceKey(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal bcData As RFSTICK2.BroadcastDataType) As Boolean
        Dim SharedKey As String = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(bcData._04_KEY_DEV_PUB, MIFARE1.SM_PrivateKey)
        Return Update_CPU_ID_PrivateKey_SharedKey(DeviceTyp, DeviceSNr, bcData._03_CPU_ID, SharedKey, True)
    End Function

    ''' <summary>
    ''' A radio device: its broadcast (see Handle_DeviceBroadcast2) gives CPU ID and public key;
    ''' the private key is the one of the device's master card. An RF NetManager broadcasts as
    ''' the device it is built on (2D as 26, 6D as 62), as geraetenrF waits for it.
    ''' </summary>
    Public Function Handle_RF_DeviceAuthentication(ByVal DeviceTyp As String, ByVal DeviceTyp2 As String, ByVal DeviceSNr As String,
                                                   ByVal DeviceDesc As String, ByVal IgnoreAuthentication As Boolean) As Boolean
        DOMCOM1.Set_SM_PrivateKey_X(DeviceTyp, DeviceSNr)
        If DeviceTyp2 = "2D" Or DeviceTyp2 = "6D" Then DeviceTyp2 = If(DeviceTyp2 = "2D", "26", "62")
        If Not Handle_DeviceBroadcast2(DeviceTyp2, DeviceSNr, "", IgnoreAuthentication) Then Return False
        Return Store_DeviceKey(DeviceTyp, DeviceSNr, DOMCOM1.xBroadcastData)
    End Function

    ''' <summary>
    ''' A USB device (24, 63): the PC's routing entry FE (K2*, as conf_ipmfF writes it: this
    ''' system's number and the master card's public key, the rest zeros) couples the device;
    ''' then the alive request B2* (as Get_AliveRequest sends it) over USB gives CPU ID and
    ''' public key.
    ''' </summary>
    Public Function Handle_USB_DeviceAuthentication(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String,
                                                    ByVal IsHandheld As Boolean) As Boolean
        Dim retinfo As String = ""
        DOMCOM1.Set_SM_PrivateKey_X(DeviceTyp, DeviceSNr)
        Set_DefaultService5e(DeviceTyp, DeviceSNr)
        DOMCOM1.domcom5e.Set_DataAddr(93, -1)
        DOMCOM1.domcom5e.Set_DataHexBuf("FE01" & str0(ANLAGEN_NR, 8) & DOMCOM1.domcom5e.Create_PublicFromPrivateKey(MIFARE1.SM_PrivateKey) & StringS("0", 110))
        If Not DOMCOM1.Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, "K2*", -2, 2, IsHandheld, retinfo) Then Return False
        DOMCOM1.domcom5e.Set_DataAddr(18, -1)
        DOMCOM1.domcom5e.Set_DataHexBuf(hex0(3, 2) & DeviceTyp & DeviceSNr & StringS("0", 24))
        If Not DOMCOM1.Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, "B2*", -2, 2, IsHandheld, retinfo) Then Return False
        Dim bcData As RFSTICK2.BroadcastDataType = Build_BroadcastData(retinfo)
        If bcData._02_DEVICE_TYP_SNR = "" Then Return False
        Return Store_DeviceKey(DeviceTyp, DeviceSNr, bcData)
    End Function

End Module
