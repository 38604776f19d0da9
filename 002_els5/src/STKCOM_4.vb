' Drives one USB RF stick through the DalraDex DLL to find, check and talk to a version 4 device
' over the air. Handle_DeviceBroadcast4 calls WaitForDeviceBroadcast4, which opens the stick and
' tunes it for broadcasts. It then shows a waiting dialog and retunes the radio to the found
' device through Set_RF_RegSet4, while the pairing fields of DOMCOM1.xBroadcastData decide the
' result. Wait_BroadcastPacket4 starts a receive and polls module fields that the
' dalradex_DataReceived event handler fills, so both share bBroadcastData and the RF_ fields and
' only one wait can run at a time. The last programmed channel and sync word are cached, so tuning
' again to the same setting skips the register writes.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports DalraDex

Module STKCOM_4

    'STKComDLL object, which all RF commands will be called
    Public WithEvents dalradex As DalraDex.DalraDexDll

    ''' <summary>
    ''' Result buffer shared with dalradex_DataReceived: a one-element array means nothing usable
    ''' was kept; otherwise it holds the raw frame, the payload or the unpacked packet, depending on
    ''' how far the handler got.
    ''' </summary>
    Private bBroadcastData() As Byte
    ''' <summary>
    ''' Filters set by Wait_BroadcastPacket4 and read by the receive handler: a 24-character CPU id
    ''' that is not 24 zeros is matched against the packet, otherwise the device type string must
    ''' contain the packet's type code.
    ''' </summary>
    Private RF_ReqBroadcastCPUid As String
    Private RF_ReqDeviceTyp As String
    ''' <summary>
    ''' Empty after an accepted packet, otherwise an eight-digit hex code: a nonzero DLL status, or
    ''' the module's own 3000FFFF for bad data and 3000EEEE for a wrong address.
    ''' </summary>
    Private RF_DataReceivedError As String
    Private RF_SourceSyncWord As Integer
    Private RF_Command As Byte
    ''' <summary>
    ''' Set last by the handler, after the other RF_ fields, so the polling loop reads the error and
    ''' results only once a packet has been handled.
    ''' </summary>
    Private RF_DataReceived As Boolean
    Private RF_PacketNonceActive As Boolean

    ''' <summary>
    ''' Cache of the sync word and channel last written to the radio by Set_RF_RegSet4; a channel of
    ''' -1 makes the next call reprogram. Both are reset when the dalradex instance is created.
    ''' </summary>
    Private _DestSyncWord As Integer = &HD391
    Private _DestRFChannel As Integer = -1
    Private _RF_PowerTx As Integer = 0

    ''' <summary>
    ''' Writing this or DestRFChannel changes only the cache, not the radio, so it just decides
    ''' whether the next Set_RF_RegSet4 call skips its register writes.
    ''' </summary>
    Public Property DestSyncWord() As Integer
        Get
            Return _DestSyncWord
        End Get
        Set(ByVal Value As Integer)
            _DestSyncWord = Value
        End Set
    End Property

    Public Property DestRFChannel() As Integer
        Get
            Return _DestRFChannel
        End Get
        Set(ByVal Value As Integer)
            _DestRFChannel = Value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++' 
    '888888         888888        for PA module              8888888                        '
    '888888         888888         only 1 RF-Stick           8888888                        '
    '=====================================================================================' 
    Public Function Handle_DeviceBroadcast4(ByVal DeviceTyp2 As String,
                                           ByVal DeviceSNr As String, ByVal CPU_ID As String,
                                           Optional ByVal IgnoreAuthentication As Boolean = False) As Boolean
        'IgnoreAuthentication= True in STATUSbroadcast of (not CRYPTO) "Loader"
        Dim bIsDeviceInsert, BroadcastNonce, Res As Boolean
        Dim BroadcastDeviceDescription As String

        ' A serial of FFFFFFFF marks a device being inserted, for which a type/serial mismatch
        ' with the broadcast is accepted here and in WaitForDeviceBroadcast4. CPU ids of any
        ' length other than 24 are replaced by 24 zeros.
        bIsDeviceInsert = DeviceSNr = "FFFFFFFF"
        If CPU_ID.Length <> 24 Then
            CPU_ID = StringS("0", 24)
        End If

        ' Errors raised while opening the stick or tuning the radio are shown to the user and give
        ' a False result instead of propagating.
        Try
            If WaitForDeviceBroadcast4(DeviceTyp2, DeviceSNr, CPU_ID, False, bIsDeviceInsert) = False Then GoTo EndFunc1
        Catch ex As Exception
            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "") : GoTo EndFunc1
        End Try

        With DOMCOM1.xBroadcastData
            ' The 10-character type+serial field is shown as type.serial, e.g. 0112345678 becomes
            ' "01.12345678" with quotes.
            BroadcastDeviceDescription = AddChr34(Mid(._02_DEVICE_TYP_SNR, 1, 2) & "." & Mid(._02_DEVICE_TYP_SNR, 3, 8))
            Dim BroadcastRefDeviceDescription As String = AddChr34(Mid(._00_DEST_TYP_SNR, 1, 2) & "." & Mid(._00_DEST_TYP_SNR, 3, 8))

            If ._02_DEVICE_TYP_SNR <> DeviceTyp2 & DeviceSNr Then
                'ELS_Device is not identical with REF_ELS.
                If bIsDeviceInsert = False Then
                    MsgBox1(using1S(LG(1602), BroadcastDeviceDescription) & vbNewLine & LG(1612), MsgBoxStyle.Exclamation, "") : GoTo EndFunc1
                End If
            End If

            ' A _10_NONCE of 1 is taken as the device having the expected sync words; without it,
            ' or IgnoreAuthentication, a paired or unpaired device is rejected.
            BroadcastNonce = (._10_NONCE = 1)

            ' The destination field names the reference the device is paired to: this
            ' installation's ANLAGEN_NR padded to eight digits, 00000000 for unpaired, anything
            ' unlisted for another reference, which is refused. The accept-any case leaves the
            ' With block and reaches the success path below without a nonce check.
            If (._00_DEST_TYP_SNR = "01FFFFFFFF") Then
                'ELS may connect with any REF...
            ElseIf (._00_DEST_TYP_SNR = "01" & str0(ANLAGEN_NR, 8)) Then
                'ELS_Device is paired with REF_ELS.
                'Ok - device with the correct serialnumber is in range.
                If (BroadcastNonce = True) Or IgnoreAuthentication Then
                    ' Records the time of this RF contact; every True result passes through one of
                    ' these calls.
                    Set_LastRFTickCount4()
                    Res = True : GoTo EndFunc1
                Else
                    'ELS-Device is paired, but has no correct device syncwords
                    MsgBox1(LG(1618), MsgBoxStyle.Exclamation, "") : Res = False : GoTo EndFunc1
                End If
            ElseIf (._00_DEST_TYP_SNR = "01" & "00000000") Then
                'unpaired ELS
                If (BroadcastNonce = True) Or IgnoreAuthentication Then
                    Set_LastRFTickCount4()
                    Res = True : GoTo EndFunc1
                Else
                    'ELS-Device is unpaired, but has no correct device syncwords
                    MsgBox1(LG(1618), MsgBoxStyle.Exclamation, "") : Res = False : GoTo EndFunc1
                End If
            Else
                'ELS_Device is paired with other REF_ELS.
                MsgBox1(using1S(LG(1602), BroadcastDeviceDescription) & vbNewLine & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8)), MsgBoxStyle.Exclamation, "")
                GoTo EndFunc1
            End If
        End With

        ' Only reached from the 01FFFFFFFF branch, since every other branch jumps to EndFunc1.
        Set_LastRFTickCount4()
        Return True
' Res stays False on every failure path, because only the two accepted branches set it to True.
EndFunc1:
        Return Res
    End Function

    ''' <summary>
    ''' Returns False without a message when the dialog is cancelled, and after the mismatch
    ''' message. Failures to open the stick are raised as errors for the caller to catch.
    ''' </summary>
    Private Function WaitForDeviceBroadcast4(ByRef DeviceTyp2 As String, ByRef DeviceSNr As String, ByVal CPU_ID As String,
                                            Optional ByVal WaitReset As Boolean = False, Optional ByVal IsDeviceInsert As Boolean = False) As Boolean

        ' The older stkcom2 object is cleaned up and released before dalradex opens the stick.
        If Not RFSTICK1.stkcom2 Is Nothing Then
            'proceed with DalraDex-Dll if an old object version is still kicking...
            RFSTICK1.stkcom2.CleanUp() : RFSTICK1.stkcom2 = Nothing
            DOMCOM1.domcom5e.RF_Object = Nothing
        End If

        ' A new instance forgets what the radio was set to, so the cache is reset and the channel
        ' set to -1 to force the next Set_RF_RegSet4 to write; it then waits 500 ms before the
        ' port search.
        If dalradex Is Nothing Then
            dalradex = New DalraDex.DalraDexDll()
            _DestSyncWord = &HD391
            _DestRFChannel = -1
            pause(500)
        End If

        Dim SyncWord As Integer
        Dim DeviceSyncWord As Integer
        Dim RFChannel As Integer
        Dim DeviceTyp, DeviceSerNr As String
        Dim bAbort As Boolean
        ' An empty PortName means no stick is open yet; a failed search raises error vbObjectError
        ' + 200 with a localized message.
        If dalradex.PortName = "" Then
            Dim USBName As String = ""
            If Not dalradex.FindPortNameAndOpen(USBName) Then
                Err.Raise(vbObjectError + 200, , LG(1609))
            End If
            DisplayDebug2(using1S("USB RF-Stick found on #.!", USBName), Color.Blue, True)
        End If

        ' Tunes to the broadcast setting before waiting: Nothing converts to channel 0 here, with
        ' sync word FFFF.
        Set_RF_RegSet4(Nothing, &HFFFF)
        Dim dWaitTelegram As New waitbroadcast4F()
        dWaitTelegram.DeviceTyp = DeviceTyp2

        ' WAITRESET with a 15 s timeout is used when a device restart is awaited; otherwise the
        ' dialog keeps its own timeout.
        If (WaitReset = True) Then
            dWaitTelegram.Tag = "WAITRESET"
            dWaitTelegram.Broadcast_WaitTimeout = 15000
            'wait max 15 sec for restart.
        Else
            dWaitTelegram.Tag = ""
        End If
        dWaitTelegram.Broadcast_CPUid = CPU_ID
        dWaitTelegram.Broadcast_DeviceTyp = DeviceTyp2

        ' The broadcast fields are read after the dialog closes and before it is unloaded; a
        ' result other than OK returns False with no retuning.
        Dim Res As DialogResult = dWaitTelegram.ShowDialog()
        pause(20)
        Dim BroadcastDeviceSNr As String = DOMCOM1.xBroadcastData._02_DEVICE_TYP_SNR
        SyncWord = dWaitTelegram.Broadcast_Syncword
        RFChannel = DOMCOM1.xBroadcastData._11_RF_CHANNEL
        dWaitTelegram.Unload()

        If Res <> DialogResult.OK Then
            Exit Function
        End If

        DeviceTyp = Mid(BroadcastDeviceSNr, 1, 2)
        DeviceSerNr = Mid(BroadcastDeviceSNr, 3, 8)

        ' With a different device in range, the message names it with its looked-up description,
        ' trying type 42 when the first lookup returns nothing; the function then returns False.
        If BroadcastDeviceSNr <> DeviceTyp2 & DeviceSNr AndAlso IsDeviceInsert = False Then
            'Gerät nicht ident mit REF_ELS.
            Dim GHdn_Desc As String = Get_GeraetDeviceDesc(DeviceTyp, DeviceSerNr, bAbort)
            If Not bAbort Then
                If GHdn_Desc = "" Then
                    GHdn_Desc = Get_GeraetDeviceDesc("42", DeviceSerNr, bAbort)
                End If
                Dim BroadcastDeviceDescription As String = AddChr34(DeviceTyp & "." & DeviceSerNr)
                Dim BroadcastRefDeviceDescription As String = AddChr34(DeviceTyp2 & "." & DeviceSNr)
                If GHdn_Desc <> "" Then
                    BroadcastDeviceDescription = Format2(BroadcastDeviceDescription, GHdn_Desc)
                End If
                MsgBox1(LG(1610) & vbNewLine & vbNewLine & using2S(LG(1611), BroadcastDeviceDescription, BroadcastRefDeviceDescription), MsgBoxStyle.Exclamation, "")
                DisplayDebug("Device type/serialno not identical.!", True)
            End If
        Else
            ' The device sync word comes from the last four hex digits of the broadcast serial,
            ' with three fixed replacements; e.g. serial 12345678 gives 0x5678, one ending in 0000
            ' gives 0x7FFF. The result is True only once Set_RF_RegSet4 has tuned to it.
            Dim ls_SyncWordIsSet As String = Right(DeviceSerNr, 4)
            Select Case ls_SyncWordIsSet
                Case "0000"
                    DeviceSyncWord = &H7FFF
                Case "5555"
                    DeviceSyncWord = &HD554
                Case "AAAA"
                    DeviceSyncWord = &H2AA9
                Case Else
                    DeviceSyncWord = valHexStrI(Right(DeviceSerNr, 4))
            End Select

            ' Only in debug mode is the sync word reported by the dialog compared with the
            ' expected one; a mismatch returns False before any retuning.
            If DO_DEBUGMODE Then
                If DeviceSerNr = "FFFFFFFF" Then
                    If SyncWord <> &HFFFF Then
                        'for StationBroadcast DEVICE_SYNC_WORD is always &HFFFF
                        MsgBox1(using1S("Broadcast Syncword (0x#) not identical with 0xFFFF.!", hex0(SyncWord, 4)), MsgBoxStyle.Exclamation, "DEBUGMODE")
                        Exit Function
                    End If
                ElseIf DeviceSyncWord <> SyncWord Then
                    'in broadcast serialnumber/syncword  of ELS is the DEVICE_SYNC_WORD.
                    MsgBox1(using2S("Broadcast Syncword (0x#) not identical with Device Syncword (0x#).!", hex0(SyncWord, 4), hex0(DeviceSyncWord, 4)), MsgBoxStyle.Exclamation, "DEBUGMODE")
                    Exit Function
                End If
            End If

            'pseudo connect to device(ELS) with SyncWord & RFChannel
            If Set_RF_RegSet4(RFChannel, DeviceSyncWord) Then WaitForDeviceBroadcast4 = True

        End If ''------------------------------------------------------------------------
    End Function

    Public Property RF_PowerTx4() As Integer
        Get
            RF_PowerTx4 = _RF_PowerTx

        End Get
        Set(ByVal Value As Integer)
            ' A change sets the cached channel to -1, so the next Set_RF_RegSet4 call with a
            ' non-negative channel rewrites the registers and the PA table for the new power index
            ' instead of returning early.
            If Not (_RF_PowerTx = Value) Then _DestRFChannel = -1
            _RF_PowerTx = Value
        End Set
    End Property

    ''' <summary>
    ''' Programs the stick's CC1101 radio: a full 47-byte register set with the given sync word and
    ''' channel, then an 8-byte PA table for the current power index. A failed write raises error
    ''' 20000 with the DLL status in hex.
    ''' </summary>
    Private Function Set_RF_RegSet4(ByVal RFChannel As Integer, ByVal SyncWord As Integer) As Boolean
        'SyncWord must be set correctly til now.     ELS_Version = 4
        Dim bPATable() As Byte
        Dim PatableString As String
        Dim checkReceiveStatus As UInteger

        ReDim bPATable(7)
        Dim bTestBytePATable(46) As Byte

        ' Any pending automatic receive is cancelled first, even when the cache check below then
        ' returns without writing.
        If dalradex.GetAutoSetNextReceive() Then
            dalradex.CancelReceive(checkReceiveStatus)
        End If

        If (_DestRFChannel = RFChannel) Then
            If (_DestSyncWord = SyncWord) Then
                Return True
            End If
        End If

        Dim iIndex1, jIndex1 As Integer

        ' Out-of-range power values are clamped and stored, e.g. 9 becomes 7 and -2 becomes 0.
        Select Case _RF_PowerTx
            Case 0, 1, 2, 3, 4, 5, 6, 7
                'all OK
            Case Else
                If _RF_PowerTx < 0 Then
                    _RF_PowerTx = 0
                ElseIf _RF_PowerTx > 7 Then
                    _RF_PowerTx = 7
                End If
        End Select
        iIndex1 = _RF_PowerTx
        jIndex1 = 1
        ' The table string holds two-hex-digit bytes three characters apart, so characters 1, 4, 7
        ' ... 22 give the eight PA bytes.
        For kIndex1 As Integer = 0 To 7
            PatableString = Mid(RFSTICK2.PATABLE8(iIndex1), jIndex1, 2)
            bPATable(kIndex1) = valHexStrB(PatableString)
            jIndex1 = jIndex1 + 3
        Next

        'create test byte array.
        Dim ByteTemp As String = "06.2E.00.01.D3.91.FF.A4.45.00.00.0A.00.21.65.6A.3C.C6.16.32.F8.56.07.00.18.1D.1C.07.05.B3.87.6B.F8.B6.17.EA.2A.00.1F.41.00.59.7F.3F.88.31.09"
        ' The template is parsed the same way, 47 bytes at positions 1, 4 ... 139; bytes 4, 5, 14
        ' and 15 are then overwritten.
        iIndex1 = 1
        jIndex1 = 0
        Do While True
            PatableString = Mid(ByteTemp, iIndex1, 2)
            bTestBytePATable(jIndex1) = valHexStrB(PatableString)
            iIndex1 = iIndex1 + 3
            jIndex1 = jIndex1 + 1
            If jIndex1 > 46 Then Exit Do
        Loop

        ' hex0 pads to four digits, so sync word 0x2AA9 gives "2AA9", high byte 0x2A into index 4
        ' and low byte 0xA9 into index 5.
        ByteTemp = hex0(SyncWord, 4)
        'set 0x0004 and 0x0005 (SYNC1, SYNC0)
        bTestBytePATable(4) = valHexStrB(Mid(ByteTemp, 1, 2))
        bTestBytePATable(5) = valHexStrB(Mid(ByteTemp, 3, 2))

        ' Channels 0 to 11 index RFSTICK2.CHANNEL2 directly; any other value, including -1, uses
        ' entry 3, while the cache still records the value passed in. The entry's first two hex
        ' digits go to byte 14 and the next two to byte 15.
        Select Case RFChannel
            Case 0 To 11
                PatableString = RFSTICK2.CHANNEL2(RFChannel)
            Case Else
                PatableString = RFSTICK2.CHANNEL2(3)
        End Select

        'set destination device config.
        bTestBytePATable(14) = valHexStrB(Mid(PatableString, 1, 2))
        bTestBytePATable(15) = valHexStrB(Mid(PatableString, 3, 2))

        'try setregisterCC1101 
        checkReceiveStatus = &H7FFFFFFF
        If Not dalradex.SetAllRegisterCC1101(bTestBytePATable, checkReceiveStatus) Then
            PatableString = "Internal error: SetAllRegisterCC1101(...) returned error code: 0x" & hex0(CUInt32Int(checkReceiveStatus), 8) & ".!"
            Err.Raise(20000, , PatableString)
        End If
        ' Each write is followed by a 50 ms pause before the next radio call.
        Thread.Sleep(50)

        checkReceiveStatus = &H7FFFFFFF
        If Not dalradex.SetPATableCC1101(bPATable, checkReceiveStatus) Then
            PatableString = "Internal error: SetPATableCC1101 returned error code: 0x" & hex0(CUInt32Int(checkReceiveStatus), 8) & ".!"
            Err.Raise(20000, , PatableString)
        End If
        Thread.Sleep(50)

        ' Cached only after both writes succeed, so a raised error keeps the old values and the
        ' next call tries again.
        _DestRFChannel = RFChannel
        _DestSyncWord = SyncWord

        DisplayDebug2(using2S("RF-Channel = # / RF-SyncWord = #", CStr(RFChannel), hex0(SyncWord, 4)), Color.BlueViolet, True)

        Return True
    End Function

    ''' <summary>
    ''' One-shot timeout in hundredths of a second kept in Static variables, so only one timing can
    ''' be active at a time. Mode 1 starts it with msec \ 10 ticks, e.g. 3100 ms gives 310. Mode 2
    ''' returns True once that many ticks have passed, or when the start lies ahead of now, since
    ''' Timer restarts at midnight. Once expired the limit is 0, so later mode-2 calls keep
    ''' returning True until restarted.
    ''' </summary>
    Private Function bcTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Static bcTime As Integer
        Static bcTdeltaSec As Integer
        Dim bcTnowSec As Integer

        Select Case mode
            Case 1
                bcTime = CInt(Microsoft.VisualBasic.DateAndTime.Timer * 100)
                bcTdeltaSec = msec \ 10
            Case 2
                bcTnowSec = CInt(Microsoft.VisualBasic.DateAndTime.Timer * 100)
                If bcTime > bcTnowSec Or (bcTnowSec - bcTime) >= bcTdeltaSec Then
                    bcTdeltaSec = 0
                    bcTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Starts a DLL receive and waits until dalradex_DataReceived reports a packet or iMilliSeconds
    ''' + 100 ms pass; CPU_ID and DeviceTyp become the handler's filters. The ByRef flags report bad
    ''' data or a wrong address, and the sync word, command and nonce outputs are filled on paths
    ''' ending at endPacketData40.
    ''' </summary>
    Public Function Wait_BroadcastPacket4(ByVal iMilliSeconds As Integer, ByVal CPU_ID As String, ByVal DeviceTyp As String,
                                     ByRef PacketDataError As Boolean, ByRef PacketSourceError As Boolean, ByRef PacketNonceActive As Boolean,
                                     ByRef iPacketSyncWord As Integer, ByRef bPacketCommand As Byte) As Byte()  'only for ELS_V4

        Dim checkReceiveStatus As UInteger
        Dim timeout As UInteger = CIntUInt32(iMilliSeconds)
        If Not dalradex.StartReceiveThread(timeout, False, False, checkReceiveStatus) Then
            Dim sJS As String = "DalraDex_StartReceiveThread() returned Error: 0x" & hex0(CUInt32Int(checkReceiveStatus), 8) & ".!"
            Err.Raise(20000, , sJS)
        End If
        ' Output defaults: sync word -1 and command 255 remain when no packet supplies values.
        RF_DataReceived = False
        PacketDataError = False
        PacketSourceError = False
        iPacketSyncWord = -1
        RF_DataReceivedError = ""
        RF_PacketNonceActive = False
        '----------------------------------------------------------------------
        ReDim bBroadcastData(0)         'signalcode for bBroadcastData empty -> BroadcastFilter or TimerOverflow
        RF_ReqBroadcastCPUid = CPU_ID
        '-------------------------------------------------------------------------
        RF_ReqDeviceTyp = DeviceTyp
        RF_SourceSyncWord = -1
        RF_Command = 255

        ' The timer runs 100 ms longer than the timeout passed to StartReceiveThread.
        bcTimer(iMilliSeconds + 100, 1)
waitPacketData40:
        If bcTimer(0, 2) Then
            'reached timeoutend
            GoTo endPacketData40
        End If
        ' Polls every 50 ms; DoEvents keeps window messages flowing meanwhile.
        Thread.Sleep(50)
        Application.DoEvents()
        ' Packets the handler filters out do not set RF_DataReceived, so the loop keeps waiting
        ' for the next one until the timer expires.
        If RF_DataReceived = False Then
            GoTo waitPacketData40
        End If

        ' Empty means a packet was accepted. 20000005 and 20000006 return at once, the second
        ' after cancelling the receive, leaving the ByRef sync word, command and nonce outputs at
        ' their defaults. 3000FFFF and 3000EEEE set the matching flag; any other code is raised as
        ' error 20000.
        If RF_DataReceivedError = "" Then
            GoTo endPacketData40
        ElseIf RF_DataReceivedError = "20000005" Then
            Return bBroadcastData
        ElseIf RF_DataReceivedError = "20000006" Then
            dalradex.CancelReceive(checkReceiveStatus)
            Return bBroadcastData

        ElseIf RF_DataReceivedError = "3000FFFF" Then
            PacketDataError = True
            GoTo endPacketData40
        ElseIf RF_DataReceivedError = "3000EEEE" Then
            PacketSourceError = True
            GoTo endPacketData40
        Else
            Dim sJS1 As String = "DalraDex_RF_DataReceived() returned Error: 0x" & RF_DataReceivedError & ".!"
            Err.Raise(20000, , sJS1)
        End If
' Reached on acceptance, an error flag or timeout; the receive is cancelled before the handler's
' results are copied out, and a failed cancel raises error 20000.
endPacketData40:
        If dalradex.CancelReceive(checkReceiveStatus) = False Then
            Dim sJS As String = "DalraDex_CancelReceive() returned Error: 0x" & hex0(CUInt32Int(checkReceiveStatus), 8) & ".!"
            Err.Raise(20000, , sJS)
        End If
        iPacketSyncWord = RF_SourceSyncWord
        bPacketCommand = RF_Command
        PacketNonceActive = RF_PacketNonceActive
        ' After a timeout with no handled packet, this holds a single element.
        Return bBroadcastData

    End Function
    Private Sub dalradex_DataSend(ByVal dwRes As UInteger, ByVal bSendData() As Byte) Handles dalradex.DataSend
        ' This event will be triggered when the dll send a frame on the air.
        ' Can be used to debug the sended data.
    End Sub
    ''' <summary>
    ''' Decodes one frame into bBroadcastData and the RF_ fields, marking completion last through
    ''' RF_DataReceived. Frames of unknown length and those rejected by the CPU-id or device-type
    ''' filter return without setting that flag, so the waiter keeps listening.
    ''' </summary>
    Private Sub dalradex_DataReceived(ByVal dwRes As UInteger, ByVal bProCmd As Byte, ByVal HandleReceivedPackets As Boolean, ByVal bRecvData1() As Byte, ByVal bRecvData2() As Byte) Handles dalradex.DataReceived
        ' This event will be raised when a ELS V4 packet is received.
        ' bRecvData1(0) = Framelen

        If dwRes <> 0 Then
            ' A nonzero status becomes eight hex digits, e.g. 0x20000005 gives "20000005", which
            ' Wait_BroadcastPacket4 compares as text.
            RF_DataReceivedError = hex0(CUInt32Int(dwRes), 8)
            GoTo EndFunc3
        End If
        Dim FrameLen As Integer = bRecvData1(0)
        ' Six frame lengths are accepted; 220, 123 and 124 mark nonce packets, which switch on the
        ' early filter, the address check and crypto unpacking below.
        Select Case FrameLen
            Case 87, 88, 184
                RF_PacketNonceActive = False
                'fall true
            Case 220, 123, 124
                RF_PacketNonceActive = True
                'fall true
            Case Else
                'fall false
                Exit Sub
        End Select
        Dim CFlen As Integer = 7
        Dim CrcE0 As Integer
        Dim CBCOK As Boolean = True
        ' Header check: byte 1 must be 0x80 and byte 2 must have its low two bits clear; bytes 3,
        ' 4 and 7 are read without a check. The source sync word is little-endian in bytes 5 and
        ' 6, e.g. 0x91 and 0xD3 give 0xD391.
        If CBCOK Then CrcE0 = bRecvData1(1) : CBCOK = (CrcE0 = &H80)
        If CBCOK Then CrcE0 = bRecvData1(2) : CBCOK = (CrcE0 And &H3) = 0
        If CBCOK Then CrcE0 = bRecvData1(3)
        If CBCOK Then CrcE0 = bRecvData1(4)
        If CBCOK Then RF_SourceSyncWord = bRecvData1(6) * 256 + bRecvData1(5)
        If CBCOK Then CrcE0 = bRecvData1(7)

        ' On a bad header the whole frame after the length byte is kept, so the caller gets the
        ' raw bytes with PacketDataError set.
        If CBCOK = False Then
            ReDim bBroadcastData(FrameLen - 1)
            Array.Copy(bRecvData1, 1, bBroadcastData, 0, FrameLen)
            RF_DataReceivedError = "3000FFFF"
            GoTo EndFunc3
        End If

        ' The payload follows the seven header bytes; e.g. frame length 87 leaves 80 payload
        ' bytes, copied from index 8 onward.
        Dim DataStart As Integer = CFlen + 1
        FrameLen = FrameLen - (DataStart - 1)
        ReDim bBroadcastData(FrameLen - 1)
        Array.Copy(bRecvData1, DataStart, bBroadcastData, 0, FrameLen)

        Dim OnlyScpDataStr As String
        ' The payload becomes a hex string, two digits per byte, which is the form
        ' Unpack_PacketData is given.
        OnlyScpDataStr = StringS("-", FrameLen * 2)
        Dim iScpDaLenString As String = ""
        Dim HBus As Integer = 1
        For CBC As Integer = DataStart To ((DataStart + FrameLen) - 1)
            Mid(OnlyScpDataStr, HBus, 2) = hex0(bRecvData1(CBC), 2)
            HBus = HBus + 2
        Next CBC
        Dim ScpDaLen, Rbus1 As Byte
        Dim SDSCPNonce, SDScpDaLen As Byte
        Dim SDDstAdr, SDSrcAdr As Integer

        ' The first 10 payload bytes (20 hex digits) form a head: one byte compared with the
        ' stored source system byte, a 4-byte destination address, a length byte and a 4-byte
        ' source address. The head is later put back in front of the unpacked data.
        SDSCPNonce = valHexStrB(Mid(OnlyScpDataStr, 1, 2))
        SDDstAdr = valHexStrI(Mid(OnlyScpDataStr, 3, 8))
        ScpDaLen = valHexStrB(Mid(OnlyScpDataStr, 11, 2))
        SDSrcAdr = valHexStrI(Mid(OnlyScpDataStr, 13, 8))

        Dim SDDstAdr1Sys_B1 As Byte
        Dim SDDstAdr2SysSub_B2 As Integer

        ' The source device, crypto, signature and nonce settings of dalvobexe are shared. They are
        ' saved here and restored right after Unpack_PacketData, so this handler leaves them as it
        ' found them.
        dalvobexe.Get_SourceDevice(SDDstAdr1Sys_B1, SDDstAdr2SysSub_B2) 'get old destinaadr
        Dim BAK_Crypto As Byte = dalvobexe.RTI_Crypto
        Dim BAK_Signature As Byte = dalvobexe.RTI_Signature
        Dim BAK_NonceEnabled As Boolean = dalvobexe.RTI_NonceEnabled

        ' For nonce packets the CPU id is taken from hex position 89 of the raw payload (byte 44),
        ' otherwise the type code at hex position 11 (byte 5) must occur in RF_ReqDeviceTyp. The
        ' packet must then carry the address stored with Set_SourceDevice, or it is flagged
        ' 3000EEEE.
        If RF_PacketNonceActive = True Then
            If RF_ReqBroadcastCPUid.Length = 24 AndAlso RF_ReqBroadcastCPUid <> StringS("0", 24) Then
                If Mid(ByteArrayToHexAscii(bBroadcastData, False), 89, 24) <> RF_ReqBroadcastCPUid Then
                    'wrong chipid no answer from ELS4
                    ReDim bBroadcastData(0) : Exit Sub
                End If
            ElseIf RF_ReqDeviceTyp.Length > 0 Then
                Dim bCmpStr As String = Mid(ByteArrayToHexAscii(bBroadcastData, False), 11, 2)
                If InStr(RF_ReqDeviceTyp, bCmpStr) = 0 Then
                    ReDim bBroadcastData(0) : Exit Sub
                End If
            End If
            If SDSCPNonce <> SDDstAdr1Sys_B1 OrElse SDDstAdr <> SDDstAdr2SysSub_B2 Then
                RF_DataReceivedError = "3000EEEE"   ' wrong address no answer from currently requested ELS
                GoTo EndFunc3
            Else
                dalvobexe.RTI_Crypto = 1 : dalvobexe.RTI_Signature = 1 : dalvobexe.RTI_NonceEnabled = True
            End If
        Else
            ' Without a nonce the packet's own address is accepted and stored for the unpack, with
            ' crypto, signature and nonce switched off.
            dalvobexe.Set_SourceDevice(SDSCPNonce, SDDstAdr) 'set last broadcast-requested-ELSdeviceadr
            dalvobexe.RTI_Crypto = 0 : dalvobexe.RTI_Signature = 0 : dalvobexe.RTI_NonceEnabled = False
        End If
        dalvobexe.DLL_Mode = 1
        '
        Rbus1 = 128
        ' DLL_Mode 1 is set only around this call; a nonzero result or an empty output is treated
        ' as bad data (3000FFFF).
        Dim funcRes As Integer = dalvobexe.Unpack_PacketData(ScpDaLen, SDSrcAdr, OnlyScpDataStr, SDScpDaLen, Rbus1, iScpDaLenString)
        dalvobexe.Set_SourceDevice(SDDstAdr1Sys_B1, SDDstAdr2SysSub_B2)
        dalvobexe.RTI_Crypto = BAK_Crypto : dalvobexe.RTI_Signature = BAK_Signature : dalvobexe.RTI_NonceEnabled = BAK_NonceEnabled
        dalvobexe.DLL_Mode = 0
        If funcRes <> 0 Then
            RF_DataReceivedError = "3000FFFF"
            GoTo EndFunc3
        End If
        If iScpDaLenString = "" Then
            RF_DataReceivedError = "3000FFFF"   ' wrong dlength or crc error no answer from currently requested ELS
            GoTo EndFunc3
        Else
            ' The filters are checked again on the unpacked data, where the CPU id starts at hex
            ' position 11 and the type code is the first two digits; this also covers packets
            ' without nonce, which skipped the earlier check.
            If RF_ReqBroadcastCPUid.Length = 24 AndAlso RF_ReqBroadcastCPUid <> StringS("0", 24) Then
                If Mid(iScpDaLenString, 11, 24) <> RF_ReqBroadcastCPUid Then
                    'wrong chipid - no answer from ELS4
                    ReDim bBroadcastData(0) : Exit Sub
                End If
            ElseIf RF_ReqDeviceTyp.Length > 0 Then
                If InStr(RF_ReqDeviceTyp, Mid(iScpDaLenString, 1, 2)) = 0 Then
                    ReDim bBroadcastData(0) : Exit Sub
                End If
            End If
            ' The command byte is the value Unpack_PacketData returned through SDScpDaLen.
            RF_Command = SDScpDaLen

            ' The 20-digit head is prefixed and the string converted back to bytes, e.g. 20 + 40
            ' digits give a 30-byte result.
            iScpDaLenString = Mid(OnlyScpDataStr, 1, 20) & iScpDaLenString

            Dim iPacSize, iLenbytes As Integer
            iPacSize = Len(iScpDaLenString)
            iLenbytes = iPacSize \ 2
            HBus = 0
            ReDim bBroadcastData(iLenbytes - 1)
            For iSubIndex1 As Integer = 1 To iPacSize - 1 Step 2
                bBroadcastData(HBus) = valHexStrB(Mid(iScpDaLenString, iSubIndex1, 2))
                HBus = HBus + 1
            Next iSubIndex1
        End If
EndFunc3:
        ' Set on every path through EndFunc3, after the results, so Wait_BroadcastPacket4 sees a
        ' finished packet or error code.
        RF_DataReceived = True

    End Sub
End Module
