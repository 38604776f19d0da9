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

    Public stkcom2 As STKCom2.STKCom2Dll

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

        ' il 3: the CPU id (24 zeros) is not sent as a filter.
        DOMCOM1.domcom5e.Set_DataAddr(18, -1)
        DOMCOM1.domcom5e.Set_DataHexBuf(hex0(3, 2) & devtyp & DeviceSNr & StringS("0", 24))
        rc2 = DOMCOM1.domcom5e.Send_Command(valHexStrB(devtyp), valHexStrI(DeviceSNr), &H62, "B2*",
                                            If(DOMCOM1.domcom5e.RF_SendWithoutWOR, 2400, 800), False, SendViaIP, False, False, retinfo)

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

End Module
