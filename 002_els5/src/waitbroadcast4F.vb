' Waits for a device broadcast packet, checks it, and unpacks its fields into
' DOMCOM1.xBroadcastData. Callers set the timeout, CPU id and device type through the properties
' before showing the form. The Shown handler then runs the blocking receive while Timer1 counts
' the progress bar down from 100. A packet that passes every check ends in DialogResult OK with
' AnlagenNr and BroadcastDotData filled in; a rejected, empty or failed receive ends in Cancel.
' Tag chooses the waiting text.
Imports System.Threading
Imports els5.ELS5_FCT
Imports els5.MIFARE1
Imports els5.DECLARES
Imports els5.ELS_5

Public Class waitbroadcast4F
    ''' <summary>
    ''' Keeps this placeholder until a packet passes every check in the Shown handler.
    ''' </summary>
    Private _AnlagenNr As String = "--------"
    Private _BroadcastDotData As String = ""
    Private _BroadcastCPUid As String = ""
    Private _BroadcastDeviceTyp As String = ""
    Private _BroadcastSyncword As Integer = &HFFFF
    Private _BroadcastWaitTimeout As Integer = 12000
    Private _DeviceTyp As String = ""
    ''' <summary>
    ''' iWait is the total wait handed to the receive call, and iWaitX is the countdown that Timer1
    ''' lowers by 100 per tick.
    ''' </summary>
    Private iWaitX As Integer
    Private iWait As Integer
    Private FormLoaded As Boolean

    Sub Unload()
        pic.Image = Nothing
        Me.Close()
    End Sub
    Public Property Broadcast_WaitTimeout As Integer
        Get
            Return _BroadcastWaitTimeout
        End Get
        Set(value As Integer)
            _BroadcastWaitTimeout = value
        End Set
    End Property
    Public Property DeviceTyp As String
        Get
            Return _DeviceTyp
        End Get
        Set(value As String)
            _DeviceTyp = value
        End Set
    End Property
    Public Property Broadcast_Syncword As Integer
        Get
            Return _BroadcastSyncword
        End Get
        Set(value As Integer)
            _BroadcastSyncword = value
        End Set
    End Property
    Public Property Broadcast_CPUid As String
        Get
            Return _BroadcastCPUid
        End Get
        Set(value As String)
            _BroadcastCPUid = value
        End Set
    End Property
    Public Property Broadcast_DeviceTyp As String
        Get
            Return _BroadcastDeviceTyp
        End Get
        Set(value As String)
            _BroadcastDeviceTyp = value
        End Set
    End Property
    Public ReadOnly Property AnlagenNr As String
        Get
            Return _AnlagenNr
        End Get
    End Property
    Public ReadOnly Property BroadcastDotData As String
        Get
            Return _BroadcastDotData
        End Get
    End Property

    ''' <summary>
    ''' Asks the receiver to cancel the pending wait, so the Shown handler falls through to its
    ''' Cancel result.
    ''' </summary>
    Private Sub cmdEsc_Click(sender As Object, e As EventArgs) Handles cmdEsc.Click
        Dim fehler As UInt32
        STKCOM_4.dalradex.CancelReceive(fehler)
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub

    Private Sub waitbroadcast4F_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim B() As Byte
        Dim flgError As Boolean
        Dim flgTimeout As Boolean
        Dim flgErrorChecksum As Boolean
        Dim iLen As Integer
        Dim iDefLen As Integer
        Dim S As String
        Dim iSyncword As Integer
        Dim Rx As Byte
        Dim CFGScanRes As Boolean

        If Me.Tag Is Nothing Then Me.Tag = ""
        DEVICE2.SetDevicePicture(pic, _DeviceTyp)
        Select Case CStr(Me.Tag)
            Case "WAITRESET"
                lblInfo.Text = LG(1756) & " ..."
            Case "TIMEOUT"
                lblInfo.Text = LG(1757)
            Case Else
                lblInfo.Text = LG(1758) & " ..." & vbNewLine & LG(1759)
        End Select
        SetForegroundWindow(Me.Handle.ToInt32)
        ELS5_FCT.DoEvents(False)
        ' Service 47 is set before the receive starts, so the device is addressed before listening
        ' begins.
        Call dalvobexe.Set_DefaultService_47("47", "FFFFFFFF")
        ' Adds 1200 to the configured timeout and keeps a floor of 2000, so the default 12000
        ' gives 13200, and a setting of 0 gives 2000.
        iWait = _BroadcastWaitTimeout + 1200
        If iWait < 2000 Then iWait = 2000
        iWaitX = iWait
        Timer1.Interval = 100
        Timer1.Start()
        Try
            B = STKCOM_4.Wait_BroadcastPacket4(iWait, _BroadcastCPUid, _BroadcastDeviceTyp, flgError, flgTimeout, flgErrorChecksum, iSyncword, Rx)
            Timer1.Enabled = False
            pb1.Value = 0
            If B IsNot Nothing Then
                iLen = B.Length
                ' A one-byte result is handled like no packet at all and ends in Cancel.
                If iLen <> 1 Then
                    ' S is plain hex text that is parsed by position below, two characters per
                    ' byte.
                    S = ByteArrayToHexAscii(B, False)
                    _BroadcastDotData = ByteArrayToHexAscii(B, True)
                    DisplayDebug("Broadcast received: " & _BroadcastDotData, True)
                    If flgError Then
                        MsgBox1("Fehlerhafte Broadcastdaten (PacketDataError) empfangen: " & _BroadcastDotData, vbExclamation)
                        Exit Try
                    End If
                    ' A 117-byte packet carries one extra byte, read later as the RF channel, so
                    ' it is counted as 116 for the checksum path.
                    If iLen = 117 Then
                        CFGScanRes = True
                        iLen = 116
                    End If
                    ' On a checksum flag with 116 bytes, Rx comes from byte 38 and the packet is
                    ' rebuilt from hex chars 1-20, 79-200 and, if flagged, 201-202. That gives
                    ' 10+5+12+32+12 = 71 bytes, or 72 with the extra byte. A 116-byte packet
                    ' without the checksum flag fails the length check below.
                    If flgErrorChecksum And iLen = 116 Then
                        Rx = valHexStrB(Mid(S, 75, 2))
                        Dim newS As String
                        newS = Mid(S, 1, 20) & Mid(S, 79, 10)
                        newS &= Mid(S, 89, 24) & Mid(S, 113, 64)
                        newS &= Mid(S, 177, 24)
                        If CFGScanRes Then newS &= Mid(S, 201, 2)
                        iLen = newS.Length \ 2
                        S = newS
                    End If
                    ' A 72-byte packet likewise has the trailing RF channel byte, so it is reduced
                    ' to 71 for the length check.
                    If iLen = 72 Then
                        CFGScanRes = True
                        iLen = 71
                    End If
                    iDefLen = 71
                    If iLen <> iDefLen Then
                        MsgBox1("Fehlerhafte Broadcastdaten (LengthError) empfangen: " & _BroadcastDotData, vbExclamation)
                        Exit Try
                    End If
                    ' Rx comes from the receive call, or from the packet in the 116-byte path, and
                    ' must be 0x61.
                    If Rx <> &H61 Then
                        MsgBox1(using1S("Fehlerhafte Broadcastdaten (CommandError) empfangen: Exp.: 0x61 - Got: 0x#", hex0(Rx, 2)), vbExclamation)
                        Exit Try
                    End If
                    _AnlagenNr = "FFFFFFFF"
                    ' AnlagenNr keeps FFFFFFFF only when the first five bytes read 01FFFFFFFF;
                    ' otherwise it is bytes 2 to 5 of the destination field.
                    If Mid(S, 1, 10) <> "01FFFFFFFF" Then _AnlagenNr = Mid(S, 3, 8)
                    ' The offsets are hex-character positions, so byte n starts at character 2n-1.
                    ' For example, the CPU id at 31 spans bytes 16 to 27.
                    With DOMCOM1.xBroadcastData
                        ._00_DEST_TYP_SNR = Mid(S, 1, 10)                       '5 Bytes
                        ._01_SOURCE_TYP_SNR = Mid(S, 11, 10)                    '5 Bytes
                        ._02_DEVICE_TYP_SNR = Mid(S, 21, 10)                    '5 Bytes
                        ._03_CPU_ID = Mid(S, 31, 24)                            '12 Bytes
                        ._04_KEY_DEV_PUB = Mid(S, 55, 64)                       '32Bytes
                        ._05_ROUTING_NO = valHexStrI(Mid(S, 119, 2))            '1 Byte
                        ._06_CNT_SM_DL = valH8ILoHi(Mid(S, 121, 8))             '4 Bytes
                        ._07_CNT_SM_UL = valH8ILoHi(Mid(S, 129, 8))             '4 Bytes
                        ._08_CRYPTO = valHexStrI(Mid(S, 137, 2))                '1 Byte
                        ._09_SIGNATURE = valHexStrI(Mid(S, 139, 2))             '1 Byte
                        ._10_NONCE = valHexStrI(Mid(S, 141, 2))                 '1 Byte
                        ' The syncword reported by the receive call replaces the configured
                        ' Broadcast_Syncword, and callers read it back after OK.
                        _BroadcastSyncword = iSyncword
                        If CFGScanRes Then
                            ._11_RF_CHANNEL = valHexStrI(Mid(S, 143, 2))        '1 Byte
                        Else
                            ._11_RF_CHANNEL = 0                                 '1 Byte
                        End If
                        ._12_SYNCWORD = _BroadcastSyncword    '2 Bytes
                        ._13_BC_DOT_DATA = _BroadcastDotData
                    End With
                    ' Returning here skips the Cancel below, so OK is only set for a packet that
                    ' passed every check.
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            MsgBox1(ex.Message, vbExclamation)
        End Try
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub waitbroadcast4F_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadFormSettings(Me)
        ' FormLoaded makes the first-time setup run once per instance, and Disposed clears it
        ' again.
        If Not Me.FormLoaded Then
            Me.FormLoaded = True
            Text = LG(1601) & " ..."
            frm1.Text = ""
            lblInfo.Text = ""
            pb1.Value = 100
            cmdEsc.Top = 30
        End If
    End Sub
    Private Sub waitbroadcast4F_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveFormSettings(Me)
    End Sub
    Private Sub waitbroadcast4F_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Me.FormLoaded = False
    End Sub


    ''' <summary>
    ''' Each tick computes the remaining percentage. With iWait 13200, the first tick gives
    ''' 13100*100\13200 = 99.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Static Proz As Integer
        Dim P As Integer
        iWaitX -= 100
        P = (iWaitX * 100) \ iWait
        If P <> Proz Then
            Proz = P
            ' The bar only moves on multiples of 5, so at 99 it stays put and at 95 it updates.
            If Proz >= 0 And Proz <= 100 Then If Proz Mod 5 = 0 Then pb1.Value = Proz
        End If
        ' Stops the timer once the countdown reaches zero, even if the receive is still waiting.
        If Proz <= 0 Then
            Timer1.Enabled = False
        End If
    End Sub

End Class
