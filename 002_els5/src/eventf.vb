' Reads stored events from the selected devices over the DOMCOM1 link, stores them in the database
' and reports totals, with progress bars and a cancel. eventF_Shown drives a run: with
' AUSSENSTELLEN set it first dials each modem in selectF.lvX through DialAndRead, then passes the
' list in Tag to Read_TaggedDevices. That routine hands handhelds and some single devices to
' Get_Handheld_Events, which fetches raw blocks and stores them with Insert_EventBlock; other
' lists go through rounds of Get_Events. The routines share CancelRequest, the xdevice status
' texts "ok", "done" and "error", xLfdNr (set to -1) and the pbEvents bars.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing
Imports cyvilor
Friend Class eventF
	Inherits System.Windows.Forms.Form
    
    ''' <summary>
    ''' The progress bar the readout routines advance: pbEvents(0) at the start, then the newest bar
    ''' added by Load_NextPb. Unload and the cleanup in Read_TaggedDevices set it to Nothing before
    ''' removing the extra bars.
    ''' </summary>
    Private pbX As ProgressBar
	
	''' <summary>
	''' Decides whether a close request is honoured. eventF_Load sets ulLoading, and
	''' eventF_FormClosing refuses to close while that value stands, until eventF_Shown sets ulOk or
	''' Unload sets ulUnload.
	''' </summary>
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	''' <summary>
	''' Backing value for MousePointer; eventF_FormClosing reads it back, where 13 marks a readout
	''' in progress.
	''' </summary>
	Dim FormMousePtr As Integer
    ''' <summary>
    ''' Count of entries in xdevice, filled by Get_TaggedDevices and changed by
    ''' Get_ZuodevDevicesOrAreas; the readout loops run from 1 to this count.
    ''' </summary>
    Dim TaggedDevices As Integer
    ''' <summary>
    ''' Number of extra bars loaded into pbEvents above index 0, from 0 up to 10. Load_NextPb raises
    ''' it, and the cleanup code unloads that many bars and resets it to 0.
    ''' </summary>
    Dim pbCnt As Short
    ''' <summary>
    ''' Set by InitCancel (Esc button or a refused close) and polled between device commands; the
    ''' readout routines leave early when they find it True.
    ''' </summary>
    Dim CancelRequest As Boolean
    ''' <summary>
    ''' Set in Read_ModemDevices when a modem's dial-and-read fails, and reset at the start of
    ''' eventF_Shown.
    ''' </summary>
    Dim ModemError As Boolean
	
	''' <summary>
	''' Guards the one-time setup in eventF_Load, and makes Unload return at once before loading or
	''' after disposal.
	''' </summary>
	Dim FormLoaded As Boolean
	
    ''' <summary>
    ''' Closes the form from outside. It removes the extra progress bars, then sets UnloadMode to
    ''' ulUnload so that eventF_FormClosing does not cancel the Close call.
    ''' </summary>
    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        pbX = Nothing
        If pbCnt > 0 Then
            ' Bars are unloaded from the highest index down to 1; pbEvents(0) is not unloaded
            ' here.
            For i As Integer = pbCnt To 1 Step -1
                pbEvents.Unload(i)
            Next
            pbCnt = 0
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub
    ''' <summary>
    ''' Maps the three cursor codes in use onto WinForms cursors. 0 is Default, 11 is WaitCursor
    ''' (set during database insertion and on cancel) and 13 is AppStarting (set while devices are
    ''' read). Reading returns the last stored code.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Any other code raises run-time error 5 and leaves the cursor unchanged,
                    ' although FormMousePtr already holds the new value.
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Called when the current bar is full. It adds the next bar in pbEvents, 4 units right and 3
    ''' down from the previous one. It grows the form by 4 by 3 and moves cmdEsc 2 right and 3 down
    ''' so the stack stays visible. Then it makes the new bar current through pbX. Once pbCnt
    ''' reaches 10 it returns at once, and the full bar stays current with no visible movement.
    ''' </summary>
    Private Sub Load_NextPb(ByVal SelectedDevices As Integer, ByVal LastBlock As Integer)
        If pbCnt = 10 Then
            Return
        End If
        With Me
            .Width = .Width + 4
            .Height = .Height + 3
        End With
        With Me.cmdEsc
            .Left = .Left + 2
            .Top = .Top + 3
        End With
        pbCnt = pbCnt + 1
        pbEvents.Load(pbCnt)
        With pbEvents(pbCnt)
            .Left = pbEvents(CShort(pbCnt - 1)).Left + 4
            .Top = pbEvents(CShort(pbCnt - 1)).Top + 3
            .Visible = True
            .BringToFront()
            pbX = pbEvents(pbCnt)
            ' Value is zeroed before Maximum is set so the old value is not carried into the new
            ' range, and the final 1 counts the step that called for the new bar. The maximum is
            ' capped at 32000: 3 devices with 200 blocks give 600, while 200 devices with 200
            ' blocks would give 40000 and are cut to 32000.
            .Value = 0
            .Maximum = MinI(SelectedDevices * LastBlock, 32000)
            .Value = 1
        End With
        pause(100)
    End Sub
    ''' <summary>
    ''' Checks the newest stored event date of device i against the current time before its events
    ''' are read. It returns False on a query error. It also returns False when the stored date lies
    ''' in the future and the user does not answer Yes; No is the default button. Otherwise it
    ''' returns True. MaxEventDateDb stays set on the device as a side effect.
    ''' </summary>
    Private Function ReadMaxEventDateDb(ByVal i As Integer, ByVal xxdev As String) As Boolean
        With xdevice(i)
            Dim SqlErr As Boolean
            Dim r As String = ELS_5.Get_Field("quadalin.Ereignisse", "max(ereignisdatum)", "where DeviceNr=" & CStr(.DeviceNr), SqlErr, False)
            If SqlErr Then Return False
            ' The stored date and the current time both go through DateTimeDbToDouble, so the
            ' comparison uses one numeric scale.
            .MaxEventDateDb = DateTimeDbToDouble(r)
            Dim n As Double = DateTimeDbToDouble(DateTimeToDB())
            If .MaxEventDateDb > n Then
                ' xxdev is the device caption built by the caller, so the question names the
                ' device concerned.
                Dim xMsg As String = xxdev & vbCrLf & using1S(ELS_5.LG(975), DateTimeDbToGr(r)) & vbCrLf & "( ELS internal name: Device.MaxEventDateDb )" & vbCrLf & vbCrLf & ELS_5.LG(575)
                If MsgBox1(xMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Reads events from a handheld (IsHandheld True), or from one directly connected device of a
    ''' block-reading type, and stores them through Insert_EventBlock. The device type sets the
    ''' mode: the command s1, the block count SizeBlock, the record length LastAdrKey, the header
    ''' limit aAddr and the full reply length aPtr. For each device still "ok" it requests blocks
    ''' until a short reply, a block limit or an error, collects the data in zEnd and inserts it.
    ''' Failures set xLfdNr to -1, and a message box sums up the counts.
    ''' </summary>
    Private Sub Get_Handheld_Events(ByVal IsHandheld As Boolean)

        Dim GesEvents As Integer
        Dim r As Integer
        Dim s As Integer
        Dim t As Integer
        Dim xVersion As Integer
        Dim SizeBlock1 As Integer
        Dim SizeBlock3 As Integer
        Dim yRdBlockNr As Long
        Dim dw As Long
        Dim PtrUnitNr As Integer
        Dim Error2 As Boolean
        Dim Error1 As Boolean
        Dim xHandheld As Boolean
        Dim xHost As Boolean
        Dim HandheldEvents As Boolean
        Dim HandheldRdHoldingReg As Boolean
        Dim HandheldAppTagReg As Boolean
        Dim HandheldGetEpromData As Boolean
        Dim HandheldGetEpromBuf As Boolean
        Dim HandheldVerifyReq As Boolean
        Dim ReadEventBlocks As Boolean
        Dim HandheldA4D4 As Boolean
        Dim EventDevices As Boolean
        Dim WLo As Byte
        Dim WHi As Byte
        Dim xDbErr As Boolean
        Dim xLen As Integer

        Dim zDomCom As CONSTS.DeviceType
        zDomCom.Initialize()
        Dim buffer() As Byte
        Dim zEnd As String
        Dim s1 As String
        Dim z0 As String = ""
        Dim a0 As String
        Dim z2 As String
        Dim y As String
        Dim z As String
        Dim a2 As String
        Dim zDevices As String
        Dim zPtr As String
        Dim a As Integer
        Dim d As Integer
        Dim xBlock As Integer
        Dim xPtr As Integer
        Dim h As Integer
        Dim n As Integer
        Dim e As Integer
        Dim c As Integer
        Dim LastAdrKey As Integer
        Dim SizeBlock As Integer
        Dim aPtr As Integer
        Dim aAddr As Integer
        Dim cnt As Integer
        Dim er As Integer
        Dim ev As String
        Dim fp As String
        Dim fq As String
        Dim fr As String
        Dim fs As String
        Dim xLogSfo As Integer
        Dim LastAdrKey1 As Integer
        Dim LastAdrKey2 As Integer
        Dim zBuf As String
        Dim aCont1 As Boolean
        Dim xDoEventX As Boolean = True
        Dim ILo As Byte
        Dim IHi As Byte

        ' Handheld path: the handheld itself is xdevice(1). The devices to read come from the list
        ' it returns, after the user chooses among them.
        If IsHandheld = True Then
            zDomCom = xdevice(1)
            ' Tells the link layer which handheld relays the following commands, using its type
            ' and serial read as hex.
            DOMCOM1.dalvobex.Set_HandheldDevice(valHexStrB(zDomCom.DeviceTyp.Value), valHexStrI(zDomCom.DeviceSNr.Value))
            z = using1S("<#>", zDomCom.DeviceDesc) & vbCrLf
            SetLabelCaption(lblEventInfo, z & ELS_5.LG(1066) & "..........")
            ' Types "08" and "09" switch on block reading without a sub-mode. They therefore reach
            ' the branch that sizes blocks from the tagged device types.
            EventDevices = (zDomCom.DeviceTyp.Value = "08" Or zDomCom.DeviceTyp.Value = "09")
            If EventDevices = True Then
                ReadEventBlocks = True
            End If
            HandheldA4D4 = (zDomCom.DeviceTyp.Value = "06" Or zDomCom.DeviceTyp.Value = "07")

            ' Types "06" and "07" ask for the device list with command "B8"; an empty list is
            ' reported with LG(1065) and ends the readout.
            If HandheldA4D4 = True Then
                zDevices = Read_Handheld_EventDevices(zDomCom, "B8", Error1)
                SetLabelCaption(lblEventInfo, vbCrLf & "..........")
                If Error1 = True Then
                    xLfdNr = -1
                    Exit Sub
                End If
                If zDevices = "" Then
                    MsgBox1(LG(1065), MsgBoxStyle.Information, "")
                    xLfdNr = -1
                    Exit Sub
                End If
                TaggedDevices = 0
                CheckMandant = True
                Get_TaggedDevices(zDevices, TaggedDevices, xHandheld, xHost, Error1, False)
                If Error1 = True Then
                    xLfdNr = -1
                    Exit Sub
                End If
                y = LG(309) & " ..."
                z2 = Format2(LG(93), zDomCom.DeviceDesc)
                ' c is the number of devices chosen. It sizes the progress bar and is lowered when
                ' a device has no data; a result of 0 ends the readout.
                c = ChooseDevices_lv(TaggedDevices, 6210, y, z2, 0, 0, False)
                If c = 0 Then
                    xLfdNr = -1
                    Exit Sub
                End If
                HandheldEvents = True
            Else
                ' Other handhelds use "O8" for the device list at version 28 and above, or for an
                ' event-device type. Older versions use Read_HandheldDevices with a different
                ' caption.
                xVersion = Get_HandheldVersion2(zDomCom, Error1)
                If Error1 = True Then
                    xLfdNr = -1
                    Exit Sub
                End If
                y = LG(309) & " ..."
                If xVersion >= 28 Or EventDevices = True Then
                    ' Handheldversion >= 2.8d
                    zDevices = Read_Handheld_EventDevices(zDomCom, "O8", Error1)
                    z2 = Format2(LG(93), zDomCom.DeviceDesc)
                Else
                    zDevices = Read_HandheldDevices(zDomCom, Error1)
                    z2 = Format2(LG(67), zDomCom.DeviceDesc)
                End If
                SetLabelCaption(lblEventInfo, vbCrLf & "..........")
                If Error1 = True Then
                    xLfdNr = -1
                    Exit Sub
                End If
                TaggedDevices = 0
                CheckMandant = True
                Get_TaggedDevices(zDevices, TaggedDevices, xHandheld, xHost, Error1, False)
                If Error1 = True Then
                    xLfdNr = -1
                    Exit Sub
                End If
                c = ChooseDevices_lv(TaggedDevices, 6210, y, z2, 0, 0, False)
                If c = 0 Then
                    xLfdNr = -1
                    Exit Sub
                End If
            End If
        Else
            ' Direct path: one device (c = 1) whose DeviceTyp2 sets at most one sub-mode flag.
            ' Unlisted types that pass IsMifareDevice use the verify-request mode; the rest keep
            ' every flag False and end up in "J" mode.
            c = 1
            HandheldEvents = False
            HandheldRdHoldingReg = False
            HandheldAppTagReg = False
            HandheldGetEpromData = False
            HandheldGetEpromBuf = False
            HandheldVerifyReq = False
            Select Case xdevice(1).DeviceTyp2.Value
                Case "14"
                    HandheldEvents = True
                Case "15"
                    HandheldRdHoldingReg = True
                Case "16"
                    HandheldAppTagReg = True
                Case "21", "22"
                    HandheldGetEpromBuf = True
                    ' For the buffer types, the DoEvents setting later handed to Insert_EventBlock
                    ' follows the global DO_EVENTX; other modes keep True.
                    xDoEventX = DO_EVENTX
                Case "32", "34", "36", "3C", "3E", "3F"
                    HandheldGetEpromData = True
                Case "40", "41", "47", "49", "4B", "4D", "4F"
                    HandheldGetEpromBuf = True
                    xDoEventX = DO_EVENTX
                Case Else
                    If IsMifareDevice(xdevice(1).DeviceTyp2.Value, True) Then
                        HandheldVerifyReq = True
                        xDoEventX = True
                    End If
            End Select
            ' Verify-request mode is left out of ReadEventBlocks, so its own branch below handles
            ' it.
            ReadEventBlocks = HandheldRdHoldingReg Or HandheldAppTagReg Or HandheldGetEpromData Or HandheldGetEpromBuf
            zDomCom = xdevice(1)
        End If
        ' Progress starts on the first bar, and the AppStarting cursor (13) marks the readout as
        ' running for eventF_FormClosing.
        pbX = pbEvents(0)
        MousePointer = 13
        System.Windows.Forms.Application.DoEvents()
        ' Mode table. SizeBlock is the block count per device for progress and stop checks, and
        ' LastAdrKey the number each reply length must divide by. aAddr is the largest header
        ' offset accepted in block 0, aPtr the length of a full reply and s1 the read command. The
        ' read loop applies the same settings again for each device.
        If HandheldEvents = True Then
            SizeBlock = 63
            LastAdrKey = 10
            aAddr = 10
            aPtr = 80
            ' For example, 3 chosen devices at 63 blocks each give a bar of 189 steps.
            pbX.Maximum = c * SizeBlock
            s1 = "I"
        ElseIf ReadEventBlocks = True Then
            If HandheldRdHoldingReg = True Or HandheldGetEpromData = True Then
                SizeBlock = 375
                SizeBlock1 = 375
                SizeBlock3 = SizeBlock1 * 3
                LastAdrKey = 10
                aAddr = 0
                aPtr = 80
            ElseIf HandheldAppTagReg = True Then
                SizeBlock = 351
                LastAdrKey = 10
                aAddr = 0
                aPtr = 100
            ElseIf HandheldGetEpromBuf = True Then
                SizeBlock = 200
                LastAdrKey = 14
                aAddr = 0
                aPtr = 140
            ElseIf HandheldVerifyReq = True Then
                SizeBlock = 167
                LastAdrKey = 14
                aAddr = 0
                aPtr = 168
            Else
                LastAdrKey = 10
                aAddr = 0
                aPtr = 80
                SizeBlock = 0
                ' With no sub-mode set, the bar is sized for the largest block count among the
                ' tagged "ok" devices, falling back to 438 when none of their types is listed.
                ' Types "26", "48", "28" and "29" also set the record length to 11 and the full
                ' reply to 99.
                For i As Integer = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        Select Case xdevice(i).DeviceTyp2.Value
                            Case "11", "12", "13"
                                SizeBlock = MaxI(SizeBlock, 194)
                            Case "15"
                                SizeBlock = MaxI(SizeBlock, 375)
                            Case "16"
                                SizeBlock = MaxI(SizeBlock, 438)
                            Case "21", "22"
                                SizeBlock = MaxI(SizeBlock, 200)
                            Case "32", "34", "36", "3C", "3E", "3F"
                                SizeBlock = MaxI(SizeBlock, 375)
                            Case "40", "41", "47", "49", "4B", "4D", "4F"
                                SizeBlock = MaxI(SizeBlock, 200)
                            Case "26", "48", "28", "29"
                                LastAdrKey = 11
                                aPtr = 99
                                SizeBlock = MaxI(SizeBlock, 223)
                        End Select
                    End If
                Next
                If SizeBlock = 0 Then
                    SizeBlock = 438
                End If
            End If
            ' Capped at 32000, as in Load_NextPb.
            pbX.Maximum = MinI(c * SizeBlock, 32000)
            If HandheldGetEpromBuf = True Then
                s1 = "I°"
            ElseIf HandheldVerifyReq = True Then
                s1 = "UA*"
            Else
                s1 = "I"
            End If
        ElseIf HandheldVerifyReq = True Then
            SizeBlock = 167
            LastAdrKey = 14
            aAddr = 0
            aPtr = 168
            pbX.Maximum = c * SizeBlock
            s1 = "UA*"
        Else
            SizeBlock = 97
            LastAdrKey = 8
            aAddr = 16
            aPtr = 64
            pbX.Maximum = c * SizeBlock
            s1 = "J"
        End If
        ' Application-tag mode logs the device out first. Then "V" returns a 10-character reply
        ' whose first 8 hex characters hold the read and write pointers as low/high byte pairs.
        If HandheldAppTagReg = True Then
            Send_Logout(1, TaggedDevices, lblEventInfo, pbX)
            If xdevice(1).DeviceTypDesc <> "ok" Then
                xLfdNr = -1
                Exit Sub
            End If
            If Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, xdevice(1).DeviceTyp.Value, xdevice(1).DeviceSNr.Value, xdevice(1).DeviceDesc, "V", -1, 2, IsHandheld, z0) = False Then
                xLfdNr = -1
                Exit Sub
            End If
            ' A reply of any other length is reported as a pointer error through MsgBoxDbg.
            If Len(z0) <> LastAdrKey Then
                MsgBoxDbg(using1S("GET_EVENTS: R/W-PTR-ERROR (#)", z0), MsgBoxStyle.Critical, "")
                xLfdNr = -1
                Exit Sub
            End If
            ' Example: the characters "34120000" give a = 256 * 0x12 + 0x34 = 4660 and d = 0; both
            ' must stay below 28000.
            zPtr = Mid(z0, 1, 8)
            ILo = valHexStrB(Mid(zPtr, 1, 2))
            IHi = valHexStrB(Mid(zPtr, 3, 2))
            a = 256 * IHi + ILo
            WLo = valHexStrB(Mid(zPtr, 5, 2))
            WHi = valHexStrB(Mid(zPtr, 7, 2))
            d = 256 * WHi + WLo
            If a >= 28000 Or d >= 28000 Then
                MsgBoxDbg(using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(a, 4), hex0(d, 4)), MsgBoxStyle.Critical, "")
                xLfdNr = -1
                Exit Sub
            End If
            ' The Mid statement copies the write pointer (chars 5-8) over the read pointer (chars
            ' 1-4). The 4-byte pointer buffer handed to dalvobex therefore carries read = write,
            ' and a follows d.
            Mid(zPtr, 1, 4) = Mid(zPtr, 5, 4)
            a = d
            ' The adjusted 4-byte pointer goes into the eprom buffer with Set_EpromAddr(4, -1)
            ' before the block requests start.
            DOMCOM1.dalvobex.Set_EpromAddr(4, -1)
            DOMCOM1.dalvobex.Set_EpromHexBuf(zPtr)
        End If

        ' Buffer mode: "J°" is sent first when DO_EVENTX is set. Then "E8°" returns a record count
        ' as a low/high hex pair, and a count of zero ends the readout with LG(623).
        If HandheldGetEpromBuf = True Then
            With xdevice(1)
                z = using1S("<#>", .DeviceDesc) & vbCrLf
                SetLabelCaption(lblEventInfo, z & ELS_5.LG(1066) & "..........")
                DoEvents(False)
                If DO_EVENTX = True Then
                    If Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "J" & ChrW(176), -1, 2, IsHandheld, z0) = False Then
                        xLfdNr = -1
                        Exit Sub
                    End If
                End If
                If Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "E8" & ChrW(176), -1, 2, IsHandheld, z0) = False Then
                    xLfdNr = -1
                    Exit Sub
                End If
                Dim xErrCount As Byte = valHexStrB(Mid(z0, 1, 2))
                xLogSfo = valHexStrB(Mid(z0, 3, 2)) * 256 + xErrCount
                If xLogSfo = 0 Then
                    MsgBox1(ELS_5.LG(623), MsgBoxStyle.Information, "")
                    xLfdNr = -1
                    Exit Sub
                End If
                ' The count is rounded up to a multiple of 10 and divided by 10 for the bar: 23
                ' becomes 30 and a maximum of 3.
                While xLogSfo Mod 10 <> 0
                    xLogSfo = xLogSfo + 1
                End While
                pbX.Maximum = xLogSfo \ 10
            End With
        End If

        ' Verify-request mode: with the data address cleared, "VA*" returns two 8-character
        ' low-high hex values. Their difference is the pending count, and the second value becomes
        ' yRdBlockNr, the first block to request.
        If HandheldVerifyReq = True Then
            With xdevice(1)
                z = using1S("<#>", .DeviceDesc) & vbCrLf
                SetLabelCaption(lblEventInfo, z & ELS_5.LG(1066) & "..........")
                DoEvents(False)
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
                If Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "VA*", -2, 2, False, z0) = False Then
                    a0 = "Command: VA (GetEvent_Ptr_F6) failed.!"
                    DisplayDebug(a0, True)
                    xLfdNr = -1
                    Exit Sub
                End If
                Dim xLogSfoL As Long = valH8ILoHi(Mid(z0, 1, 8))
                yRdBlockNr = valH8ILoHi(Mid(z0, 9, 8))
                xLogSfo = CInt((xLogSfoL - yRdBlockNr) And &HFFFFFFFF)
                If xLogSfo = 0 Then
                    MsgBox1(ELS_5.LG(623), MsgBoxStyle.Information, "")
                    xLfdNr = -1
                    Exit Sub
                End If
                ' The count is rounded up to a multiple of 12 and divided by 12: 1000 - 970 = 30
                ' becomes 36 and a maximum of 3.
                While xLogSfo Mod 12 <> 0
                    xLogSfo = xLogSfo + 1
                End While
                pbX.Maximum = xLogSfo \ 12
            End With
        End If
        pause(100)

        ' Runs the device list once. It runs it a second time with "I" when the first pass used
        ' "J" and no error occurred.
        Do
            For i As Integer = 1 To TaggedDevices
                ' Devices marked "done" (no data in an earlier pass) or "error" are skipped.
                If xdevice(i).DeviceTypDesc = "ok" Then
                    With xdevice(i)
                        er = .DeviceNr
                        ev = .LeserNr
                        fp = .DeviceTyp.Value
                        fs = .DeviceTyp2.Value
                        fq = .DeviceSNr.Value
                        fr = .DeviceDesc
                    End With
                    ' The block settings are reset for this device. With no sub-mode set they now
                    ' come from this device's type alone, not from the largest over the list.
                    If HandheldEvents = True Then
                        SizeBlock = 63
                        LastAdrKey = 10
                        aAddr = 10
                        aPtr = 80
                        pbX.Maximum = c * SizeBlock
                        s1 = "I"
                    ElseIf ReadEventBlocks = True Then
                        If HandheldRdHoldingReg = True Or HandheldGetEpromData = True Then
                            SizeBlock = 375
                            SizeBlock1 = 375
                            SizeBlock3 = SizeBlock1 * 3
                            LastAdrKey = 10
                            aAddr = 0
                            aPtr = 80
                        ElseIf HandheldAppTagReg = True Then
                            SizeBlock = 351
                            LastAdrKey = 10
                            aAddr = 0
                            aPtr = 100
                        ElseIf HandheldGetEpromBuf = True Then
                            SizeBlock = 200
                            LastAdrKey = 14
                            aAddr = 0
                            aPtr = 140
                        ElseIf HandheldVerifyReq = True Then
                            SizeBlock = 167
                            LastAdrKey = 14
                            aAddr = 0
                            aPtr = 168
                        Else
                            LastAdrKey = 10
                            aAddr = 0
                            aPtr = 80
                            SizeBlock = 0
                            Select Case xdevice(i).DeviceTyp2.Value
                                Case "11", "12", "13"
                                    SizeBlock = MaxI(SizeBlock, 194)
                                Case "15"
                                    SizeBlock = MaxI(SizeBlock, 375)
                                Case "16"
                                    SizeBlock = MaxI(SizeBlock, 438)
                                Case "21", "22"
                                    SizeBlock = MaxI(SizeBlock, 200)
                                Case "32", "34", "36", "3C", "3E", "3F"
                                    SizeBlock = MaxI(SizeBlock, 375)
                                Case "40", "41", "47", "49", "4B", "4D", "4F"
                                    SizeBlock = MaxI(SizeBlock, 200)
                                Case "26", "48", "28", "29"
                                    LastAdrKey = 11
                                    aPtr = 99
                                    SizeBlock = MaxI(SizeBlock, 223)
                            End Select
                            If SizeBlock = 0 Then
                                SizeBlock = 438
                            End If
                        End If
                    End If
                    '--------------------------------------------------------------------

                    z = LeserName(er, ev, fr, fp) & vbCrLf
                    ' "J" and the handheld modes first read the newest stored event date. If that
                    ' query fails, or a date in the future is not confirmed, the readout returns
                    ' without the summary.
                    If s1 = "J" Then
                        SetLabelCaption(lblEventInfo, z & ELS_5.LG(619) & " ..........")
                        If ReadMaxEventDateDb(i, z) = False Then Return
                    ElseIf HandheldEvents = True Or ReadEventBlocks = True Or HandheldVerifyReq = True Then
                        SetLabelCaption(lblEventInfo, z & ELS_5.LG(93) & " ..........")
                        If ReadMaxEventDateDb(i, z) = False Then Return
                    Else
                        SetLabelCaption(lblEventInfo, z & ELS_5.LG(618) & " ..........")
                    End If
                    pause(100)
                    ' xPtr, zEnd and xBlock restart for each device; xBlock counts blocks from 0.
                    xPtr = 0
                    zEnd = ""
                    xBlock = -1
                    Do
                        xBlock = xBlock + 1
                        ' Each block request moves the bar one step, and Load_NextPb opens another
                        ' bar when the current one is full.
                        If pbX.Value < pbX.Maximum Then
                            pbX.Value = pbX.Value + 1
                        Else
                            Load_NextPb(c, SizeBlock)
                        End If

                        ' Verify-request blocks are addressed through the data buffer: 8 hex
                        ' characters of block number, low byte first, then "FFFFFFFF". Block 0
                        ' uses yRdBlockNr. Later blocks use dw, the write block of the last reply
                        ' advanced by its unit count.
                        If HandheldVerifyReq = True Then
                            If xBlock = 0 Then
                                valHexStrL("FFFFFFFF")
                                zBuf = hex0LLoHi(yRdBlockNr, 8) & "FFFFFFFF"
                            Else
                                zBuf = hex0LLoHi(dw, 8) & "FFFFFFFF"
                            End If
                            DOMCOM1.domcom5e.Set_DataAddr(8, -1)
                            DOMCOM1.domcom5e.Set_DataHexBuf(zBuf)
                            ' In the other modes the block index itself is sent as the address
                            ' key.
                            LastAdrKey1 = -2
                            LastAdrKey2 = 2
                        Else
                            LastAdrKey1 = xBlock
                            LastAdrKey2 = 0
                        End If
                        ' Type "47" outside the event-device modes may retry a failed request. The
                        ' user is asked with LG(1752), and the request repeats while the answer is
                        ' Yes. Return code -999 from DOMCOM1 ends the attempts without asking.
                        If EventDevices = False AndAlso fs = "47" Then
                            Do
                                aCont1 = Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, fp, fq, fr, s1, LastAdrKey1, LastAdrKey2, IsHandheld, z0)
                                If aCont1 = True Then
                                    pause(20)
                                    Exit Do
                                Else
                                    a0 = LG(1752)
                                    If DOMCOM1.LastDCReturnCode = -999 Then Exit Do
                                End If
                            Loop Until MsgBox1(a0, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes
                        Else
                            aCont1 = Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, fp, fq, fr, s1, LastAdrKey1, LastAdrKey2, IsHandheld, z0)
                        End If
                        ' A cancel from Esc or a refused close ends the readout here, once the
                        ' pending request has returned.
                        If CancelRequest = True Then
                            xLfdNr = -1
                            Exit Sub
                        End If
                        ' Outside verify-request mode, a failed request at block 22 ends the
                        ' device as complete rather than as an error, and the bar step taken for
                        ' it is undone.
                        If HandheldVerifyReq = False And aCont1 = False And xBlock = 22 Then
                            If pbX.Value > 0 Then
                                pbX.Value -= 1
                            End If
                            Exit Do
                        End If
                        ' Any other failure stops the block loop. Data already collected in zEnd
                        ' is still inserted before the device loop ends on Error2.
                        If aCont1 = False Then
                            Error2 = True
                            Exit Do
                        End If
                        ' Verify-request reply layout: read block (8 hex characters), write block
                        ' (8), a word (4), unit count (8), then the event data as hex. The data is
                        ' turned into characters before the length checks, and WrBlkNr becomes the
                        ' next block address.
                        If HandheldVerifyReq = True Then
                            Dim RdBlkNr As Long = valH8ILoHi(Mid(z0, 1, 8))
                            Dim WrBlkNr As Long = valH8ILoHi(Mid(z0, 9, 8))
                            Dim WrSfoWord As Integer = valH4LoHi(Mid(z0, 17, 4))
                            PtrUnitNr = valH8ILoHi(Mid(z0, 21, 8))
                            dw = WrBlkNr
                            a2 = Mid(z0, 29)
                            z0 = Hex2StringToString(a2)
                        ElseIf xBlock = 0 And z0 = "<NODATA>" Then
                            If s1 = "I" Then
                                a0 = z & ELS_5.LG(620)
                            Else
                                a0 = z & ELS_5.LG(621)
                            End If
                            ' Example: value 5, SizeBlock 97 and maximum 300 give min(101, 300) =
                            ' 101.
                            pbX.Value = MinI((pbX.Value + (SizeBlock - 1)), pbX.Maximum)
                            With lblEventInfo
                                .ForeColor = System.Drawing.ColorTranslator.FromOle(&HC0)
                                SetLabelCaption(lblEventInfo, a0)
                                pause(2000)
                                .ForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
                                SetLabelCaption(lblEventInfo, vbCrLf & "..........")
                            End With
                            pause(100)
                            If CancelRequest = True Then
                                xLfdNr = -1
                                Exit Sub
                            End If
                            decrI(c, 1)
                            xdevice(i).DeviceTypDesc = "done"
                            Exit Do
                        End If
                        ' A reply length that does not divide by LastAdrKey stops the readout with
                        ' an error. With LastAdrKey 10, a reply of 80 passes and one of 85 fails.
                        h = Len(z0)
                        If h Mod LastAdrKey <> 0 Then
                            MsgBoxDbg("GET_EVENTS: MOD-ERROR", MsgBoxStyle.Exclamation, "")
                            Error2 = True
                            Exit Do
                        End If
                        ' Verify-request data is appended as it is. A reply shorter than aPtr is
                        ' the last one. A full reply requests the next block through Continue Do,
                        ' which skips the block-limit checks below.
                        If HandheldVerifyReq = True Then
                            zEnd = zEnd & z0
                            dw = dw + PtrUnitNr
                            If z0.Length <> aPtr Then
                                Exit Do
                            Else
                                Continue Do
                            End If
                        ElseIf xBlock = 0 And ReadEventBlocks = False Then
                            ' Outside the block-reading modes, block 0 carries a header. Its first
                            ' 20 characters are copied into buffer(1..20) as byte values; elements
                            ' past a shorter reply stay 0.
                            buffer = New Byte(20) {}
                            For n = 1 To MinI(20, Len(z0))
                                buffer(n) = CByte(Asc(Mid(z0, n, 1)))
                            Next
                            ' e is twice the first header byte and must not pass aAddr (16 at most),
                            ' so the pointer bytes at 3 + e and 4 + e lie within the 20 bytes read.
                            e = 2 * buffer(1)
                            ' A bad offset drops only this device when others remain (c > 1); with
                            ' one device left it stops the readout with an error.
                            If e > aAddr Then
                                MsgBoxDbg("GET_EVENTS: POINTER-ERROR" & vbCrLf & z, MsgBoxStyle.Exclamation, "")
                                If c > 1 Then
                                    decrI(c, 1)
                                    xdevice(i).DeviceTypDesc = "done"
                                    Exit Do
                                End If
                                Error2 = True
                                Exit Do
                            End If
                            If HandheldEvents = True Then
                                ' Pointer from the header. For "I" it is a low-high word divided
                                ' by 10, so bytes 0x40, 0x01 give 320 \ 10 = 32. Otherwise byte 3
                                ' + e divided by 8 is added to byte 4 + e times 32, so the same
                                ' bytes give 8 + 32 = 40. The 10- or 16-character header is cut
                                ' off before the data is kept.
                                xPtr = (buffer(3 + e) + buffer(4 + e) * 256) \ 10
                                zEnd = zEnd & Mid(z0, 11)
                            Else
                                xPtr = buffer(3 + e) \ 8 + buffer(4 + e) * 32
                                zEnd = zEnd & Mid(z0, 17)
                            End If
                        Else
                            ' Later blocks, and block 0 in the block-reading modes, are appended
                            ' whole; a reply of other length than aPtr normally ends the device.
                            zEnd = zEnd & z0
                            If z0.Length <> aPtr Then
                                Select Case xdevice(i).DeviceTyp2.Value
                                    Case "21", "22"
                                        ' For "21", "22" and the types listed with "40", a
                                        ' 100-character reply also lets the read go on. Any other
                                        ' reply of other length ends the device.
                                        If Len(z0) = 100 Then
                                            Exit Select
                                        End If
                                        Exit Do
                                    Case "40", "41", "47", "49", "4B", "4D", "4F"
                                        If Len(z0) <> 100 Then
                                            Exit Do
                                        End If
                                    Case "26"
                                        Exit Do
                                    Case "48"
                                        Exit Do
                                    Case "28"
                                        Exit Do
                                    Case "29"
                                        Exit Do
                                    Case Else
                                        Exit Do
                                End Select
                            End If
                        End If
                        ' Block limits: holding-register and eprom-data modes stop after 375
                        ' blocks, or 1125 when Max_Transponder is 3000.
                        If HandheldRdHoldingReg = True Or HandheldGetEpromData = True Then
                            If xdevice(i).Max_Transponder = 3000 Then
                                If xBlock = (SizeBlock3 - 1) Then
                                    Exit Do
                                End If
                            ElseIf xBlock = (SizeBlock1 - 1) Then
                                Exit Do
                            End If
                        ElseIf HandheldAppTagReg = True Then
                            ' Application-tag mode stops at block SizeBlock - 2 (349). Before
                            ' that, the last two characters of each reply hold the next read
                            ' pointer, low byte first.
                            If xBlock = (SizeBlock - 2) Then
                                Exit Do
                            End If
                            ILo = CByte(Asc(Mid(z0, h - 1, 1)))
                            IHi = CByte(Asc(Mid(z0, h, 1)))

                            ' The high byte must carry 128 as a flag, which is removed before the
                            ' range check. For example, 0x10 and 0x85 give 256 * 5 + 16 = 1296.
                            If IHi - 128 < 0 Then
                                MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(IHi, 2) & hex0(ILo, 2)), MsgBoxStyle.Critical, "")
                                Error2 = True
                                Exit Do
                            End If

                            IHi -= 128
                            a = 256 * IHi + ILo
                            If a >= 28000 Then
                                MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(a, 4)), MsgBoxStyle.Critical, "")
                                Error2 = True
                                Exit Do
                            End If
                            ' dalvobex.IncrLoHi is handed the pair with a step of 8, and the pair
                            ' is then read back as the new pointer.
                            DOMCOM1.dalvobex.IncrLoHi(ILo, IHi, 8)

                            ' After dalvobex advances the pair, a pointer at or beyond 28000 wraps
                            ' to 0.
                            a = 256 * IHi + ILo
                            If a >= 28000 Then
                                ILo = 0
                                IHi = 0
                                a = 0
                            End If
                            ' The new read pointer and the write pointer from the initial "V"
                            ' reply are written to the eprom buffer ahead of the next request.
                            zPtr = hex0(ILo, 2) & hex0(IHi, 2) & hex0(WLo, 2) & hex0(WHi, 2)
                            DOMCOM1.dalvobex.Set_EpromAddr(4, -1)
                            DOMCOM1.dalvobex.Set_EpromHexBuf(zPtr)

                        ElseIf ReadEventBlocks = True Then
                            ' The other block-reading modes stop after SizeBlock blocks.
                            If xBlock = (SizeBlock - 1) Then
                                Exit Do
                            End If
                        End If
                    Loop
                    '----------------------------------------------------------------------------
                    If zEnd <> "" Then
                        ' The bar is filled up to this device's SizeBlock share, or to the bar's
                        ' end, so each device takes the same span of progress.
                        If xBlock < (SizeBlock - 1) Then
                            Do
                                xBlock += 1
                                If xBlock = SizeBlock Then Exit Do
                                If pbX.Value < pbX.Maximum Then
                                    pbX.Value += 1
                                    DoEvents(False)
                                Else
                                    Exit Do
                                End If
                            Loop
                            pause(200)
                        End If

                        SetLabelCaption(lblEventInfo, z & ELS_5.LG(622) & " ..........")
                        '--------------------------------------------------------------------
                        Dim PbOldValue As Integer = pbX.Value
                        Dim PbOldMaximum As Integer = pbX.Maximum
                        Dim PbOldForeColor As System.Drawing.Color = pbX.ForeColor
                        pbX.Value = 0
                        pbX.Maximum = SizeBlock
                        pbX.ForeColor = System.Drawing.Color.OrangeRed
                        MousePointer = 11
                        cmdEsc.Enabled = False
                        pause(200)
                        '--------------------------------------------------------------------
                        Dim HandheldCommsStartByte As Boolean
                        ' For these types, event devices get UTC_LocalInitDate set. Version 53 and
                        ' above read it from device field DX_T2, falling back to the fixed date,
                        ' and older versions use "0". A database error here ends the device loop
                        ' with Error2 set.
                        If fs = "26" OrElse fs = "47" OrElse fs = "48" OrElse fs = "28" OrElse fs = "29" Then
                            HandheldCommsStartByte = True
                        Else
                            HandheldCommsStartByte = False
                        End If
                        If EventDevices = True Then
                            If HandheldCommsStartByte = True Then
                                If xVersion >= 53 Then
                                    With xdevice(i)
                                        .UTC_LocalInitDate = Get_DeviceFieldX(er, "DX_T2", xDbErr)
                                        If xDbErr = True Then
                                            Error2 = True
                                            Exit For
                                        End If
                                        If .UTC_LocalInitDate = "" Then
                                            .UTC_LocalInitDate = "2016-05-01 00:00:00"   ' Delivery date of first Handheld
                                        End If
                                    End With
                                Else
                                    xdevice(i).UTC_LocalInitDate = "0"
                                End If
                            End If
                        End If
                        '-------------------------------------------------------------------- Insert Event Block
                        If Insert_EventBlock(EventDevices, xdevice(i), pbX, xPtr, LastAdrKey, zEnd, r, s, t, xDoEventX, yRdBlockNr) = True Then
                            GesEvents = GesEvents + r
                        Else
                            Error2 = True
                        End If
                        '--------------------------------------------------------------------
                        pbX.Value = 0
                        pbX.Maximum = PbOldMaximum
                        pbX.Value = PbOldValue
                        pbX.ForeColor = PbOldForeColor
                        MousePointer = 13
                        cmdEsc.Enabled = True
                        xSetFocus(cmdEsc, False)
                        DoEvents(False)
                    End If
                    '--------------------------------------------------------------------
                    If Error2 = True Then Exit For
                End If
            Next i
            ' The pass loop stops after an error, or after any pass not run with "J".
            If Error2 = True OrElse s1 <> "J" Then Exit Do
            s1 = "I"
        Loop

        ' After a clean handheld readout, the handheld is sent "C8" with the type and serial of
        ' each device still "ok". Each message holds up to ten devices after the prefix "04".
        ' Set_EpromAddr gets the byte count, at two hex characters per byte, and a failed send
        ' stops the remaining messages.
        If Error2 = False AndAlso (xVersion >= 28 Or HandheldA4D4 = True Or EventDevices = True) Then
            ' EventLogging for all tagged devices
            a2 = "04"
            cnt = 0
            For i As Integer = 1 To TaggedDevices
                If xdevice(i).DeviceTypDesc = "ok" Then
                    a2 = a2 & xdevice(i).DeviceTyp2.Value & xdevice(i).DeviceSNr.Value
                    incrI(cnt, 1)
                End If
                If cnt = 10 Or i = TaggedDevices Then
                    DOMCOM1.dalvobex.Set_EpromAddr(CByte(Len(a2) \ 2), -1)
                    DOMCOM1.dalvobex.Set_EpromHexBuf(a2)
                    aCont1 = Send_DomCom(zDomCom.IP_Adresse, zDomCom.IP_Port, zDomCom.DeviceTyp.Value, zDomCom.DeviceSNr.Value, zDomCom.DeviceDesc, "C8", -1, 0, True, z0)
                    If aCont1 = False Then Exit For
                    a2 = "04"
                    cnt = 0
                End If
            Next
        End If

        ' Summary text: t is shown with the date range xValidDate...xActualDate, and s on its own
        ' line. Both are added to GesEvents for the total.
        If t = 0 Then
            a0 = ""
        Else
            a2 = DateIntegerToGr(xValidDate) & "..." & DateIntegerToGr(xActualDate)
            If t = 1 Then
                a0 = vbCrLf & using1S(ELS_5.LG(947), a2)
            Else
                a0 = vbCrLf & using2S(ELS_5.LG(948), t, a2)
            End If
            GesEvents = GesEvents + t
        End If
        If s > 0 Then
            If s = 1 Then
                a0 = a0 & vbCrLf & ELS_5.LG(949)
            Else
                a0 = a0 & vbCrLf & using1I(ELS_5.LG(950), s)
            End If
            GesEvents = GesEvents + s
        End If

        ' xLen is back to the sum of r. With r = 40, t = 2 and s = 1 the total is 43 and xLen is
        ' 40; an xLen of 0 sets xLfdNr to -1.
        xLen = GesEvents - t - s
        If xLen > 0 Then
            If xLen = 1 Then
                a0 = a0 & vbCrLf & ELS_5.LG(951)
            Else
                a0 = a0 & vbCrLf & using1I(ELS_5.LG(952), xLen)
            End If
        Else
            xLfdNr = -1
        End If

        ' The out-of-date counts of the devices are totalled, and the message names the EventLogs
        ' folder under AppDir.
        If t > 0 Then
            n = 0
            For i As Integer = 1 To TaggedDevices
                If xdevice(i).EventsOutOfDate <> 0 Then
                    incrI(n, xdevice(i).EventsOutOfDate)
                End If
            Next
            If n > 0 Then
                a2 = AppDir & "EventLogs"
                a0 &= (vbCrLf & vbCrLf)
                a0 &= using2S(ELS_5.LG(1348), n, a2)
            End If
        End If

        ' The closing message shows the total. A total of 0 is reported only when no error
        ' occurred and at least one device is still "ok".
        If GesEvents = 0 Then
            If Error2 = False AndAlso Get_Ok_Devices(TaggedDevices) > 0 Then
                MsgBox1(ELS_5.LG(623) & a0, MsgBoxStyle.Information, "")
            End If
            xLfdNr = -1
        ElseIf GesEvents = 1 Then
            MsgBox1(ELS_5.LG(624) & a0, MsgBoxStyle.Information, "")
        Else
            MsgBox1(using1I(ELS_5.LG(625), GesEvents) & a0, MsgBoxStyle.Information, "")
        End If
    End Sub

    ''' <summary>
    ''' Reads events for the devices in DeviceList and returns True when neither a cancel nor an
    ''' error occurred. Handhelds and single devices of block-reading types go to
    ''' Get_Handheld_Events. Other lists first log out each "ok" device. They then run rounds of
    ''' Get_Events phase 1, Do_WaitData and Get_Events phase 2 until a round returns no events, and
    ''' finally sum up the counts.
    ''' </summary>
    Private Function Read_TaggedDevices(ByVal DeviceList As String) As Boolean
        Dim zDo As CONSTS.DeviceType
        zDo.Initialize()

        CancelRequest = False
        Dim s1 As String = ""
        Dim Error1 As Boolean
        Dim Error2 As Boolean
        Dim IsHandheld As Boolean
        Dim HostAndZutritt As Boolean
        Dim SizeBlock As Integer
        Dim GesEvents As Integer
        Dim LastBlock As Integer
        Dim OutdateCounter As Integer
        Dim d As Integer
        Dim e As Integer
        Dim SelectedDevices As Integer
        TaggedDevices = 0
        Get_TaggedDevices(DeviceList, TaggedDevices, IsHandheld, HostAndZutritt, Error1, False)
        If Error1 = True Then Return False
        If TaggedDevices = 0 Then
            MsgBox1(ELS_5.LG(312), MsgBoxStyle.Information, "")
            Return False
        ElseIf IsHandheld = True Then
            Get_Handheld_Events(True)
            Return False
        ElseIf TaggedDevices = 1 Then
            If IsMifareDevice(xdevice(1).DeviceTyp2.Value, True) Then
                Get_Handheld_Events(False)
                ' Jumping to 999 skips the cleanup at _999, so these single-device cases return
                ' the default False.
                GoTo 999
            End If
            Select Case xdevice(1).DeviceTyp2.Value
                Case "21", "22"
                    Get_Handheld_Events(False)
                    GoTo 999
                Case "40", "41", "47", "49", "4B", "4D", "4F"
                    Get_Handheld_Events(False)
                    GoTo 999
                Case Else
                    ' With DO_EVENTX set, every other single device except type "18" also goes to
                    ' the handheld routine.
                    If DO_EVENTX And xdevice(1).DeviceTyp.Value <> "18" Then
                        Get_Handheld_Events(False)
                        GoTo 999
                    End If
            End Select
        End If
        ' When Get_TaggedDevices reports HostAndZutritt, Get_ZuodevDevicesOrAreas refills xdevice
        ' from the first device and the user chooses from it. A cancelled choice counts as a
        ' cancel, and the modem address override below is skipped.
        If HostAndZutritt = True Then
            zDo = xdevice(1)
            Get_ZuodevDevicesOrAreas(False, zDo, 0, TaggedDevices, Error1)
            If Error1 = True Then Error2 = True
            If Error1 = True Or TaggedDevices = 0 Then GoTo _999
            Dim xTitel As String = ELS_5.LG(309) & " ..."
            Dim xText As String = using1S(ELS_5.LG(612), zDo.DeviceDesc)
            If ChooseDevices_lv(TaggedDevices, 6110, xTitel, xText, 0, 0, False) = 0 Then
                CancelRequest = True
                GoTo _999
            End If
            GoTo Not_Tagged2
        End If
        ' During a modem run (DialAndRead sets ModemProgIsActive), every tagged device is
        ' addressed through the modem's IP and port.
        If DOMCOM1.ModemProgIsActive = True And modemconnectF_active = True Then
            modemconnectF.Get_Modem_IP_Data(zDo.IP_Adresse, zDo.IP_Port)
            For i As Integer = 1 To TaggedDevices
                xdevice(i).IP_Adresse = zDo.IP_Adresse
                xdevice(i).IP_Port = zDo.IP_Port
            Next
        End If
Not_Tagged2:
        Dim xxdev As String = Build_xxDev(TaggedDevices)
        SetLabelCaption(lblEventInfo, xxdev & ELS_5.LG(626) & vbCrLf & ELS_5.LG(611))

        '--------------------------------------------------------------------
        pbEvents(0).Value = 0
        pbX = pbEvents(0)
        MousePointer = 13
        System.Windows.Forms.Application.DoEvents()

        ' A single device gets its command and bar size from its type; a mixed list uses "W" and
        ' the largest block count. Example: types "14" and "21" with 3 ok devices give max(63,
        ' 200) * 3 = 600 steps.
        If TaggedDevices > 0 Then
            ' MaxI keeps the device count used for sizing at 1 or more.
            SelectedDevices = MaxI(1, Get_Ok_Devices(TaggedDevices))
            If TaggedDevices = 1 Then
                Select Case xdevice(1).DeviceTyp2.Value
                    Case "14"
                        SizeBlock = 63
                        pbX.Maximum = SizeBlock
                        s1 = "V"
                    Case "15"
                        SizeBlock = 375
                        pbX.Maximum = SizeBlock
                        s1 = "V"
                    Case "16"
                        SizeBlock = 350
                        pbX.Maximum = SizeBlock
                        s1 = "V"
                    Case "18"
                        SizeBlock = 500
                        pbX.Maximum = SizeBlock
                        s1 = "V"
                    Case "21", "22"
                        SizeBlock = 200
                        pbX.Maximum = SizeBlock
                        s1 = "I" & ChrW(176)
                    Case "32", "34", "36", "3C", "3E", "3F"
                        SizeBlock = 375
                        pbX.Maximum = SizeBlock
                        s1 = "V"
                    Case "40", "41", "47", "49", "4B", "4D", "4F"
                        SizeBlock = 200
                        pbX.Maximum = SizeBlock
                        s1 = "I" & ChrW(176)
                    Case Else
                        If xdevice(1).Max_Transponder = 3000 Then
                            SizeBlock = 97
                        Else
                            SizeBlock = 22
                        End If
                        pbX.Maximum = SizeBlock
                        s1 = "W"
                End Select
            Else
                For i As Integer = 1 To TaggedDevices
                    Select Case xdevice(i).DeviceTyp2.Value
                        Case "14"
                            SizeBlock = MaxI(SizeBlock, 63)
                        Case "15"
                            SizeBlock = MaxI(SizeBlock, 375)
                        Case "16"
                            SizeBlock = MaxI(SizeBlock, 350)
                        Case "18"
                            SizeBlock = MaxI(SizeBlock, 500)
                        Case "21", "22"
                            SizeBlock = MaxI(SizeBlock, 200)
                        Case "32", "34", "36", "3C", "3E", "3F"
                            SizeBlock = MaxI(SizeBlock, 375)
                        Case "40", "41", "47", "49", "4B", "4D", "4F"
                            SizeBlock = MaxI(SizeBlock, 200)
                        Case Else
                            If xdevice(i).Max_Transponder = 3000 Then
                                SizeBlock = MaxI(SizeBlock, 97)
                            Else
                                SizeBlock = MaxI(SizeBlock, 22)
                            End If
                    End Select
                Next
                pbX.Maximum = MinI(SelectedDevices * SizeBlock, 32000)
                s1 = "W"
            End If
        End If

        ' The caption is saved and restored around the logout loop, which is handed lblEventInfo.
        Dim z As String = lblEventInfo.Text

        '-- Events_Readout ---------------------------------------------
        For i As Integer = 1 To TaggedDevices

            If xdevice(i).DeviceTypDesc = "ok" Then
                Send_Logout(i, TaggedDevices, lblEventInfo, pbX)
                If CancelRequest = True Then Exit For
            End If

        Next
        SetLabelCaption(lblEventInfo, z)

        ' Devices marked "done" earlier are set back to "ok", and the Get_Events rounds run when
        ' at least one device is "ok".
        If CancelRequest = False Then
            Dim ExecuteEventRoutines As Boolean
            Dim Errx As Boolean
            Dim Did_TagEventsInDB As Integer

            ExecuteEventRoutines = False
            '--------------------------------------------------------------------
            For i As Integer = 1 To TaggedDevices
                Select Case xdevice(i).DeviceTypDesc
                    Case "done"
                        xdevice(i).DeviceTypDesc = "ok"
                        ExecuteEventRoutines = True
                    Case "ok"
                        ExecuteEventRoutines = True
                End Select
            Next

            If ExecuteEventRoutines = True Then
                Dim Y1 As Boolean
                Dim zCaption As String
                Dim cc As Integer

                ' In each round, phase 1 runs for every "ok" device, then one shared wait, then
                ' phase 2 collects the results.
                Do
                    Did_TagEventsInDB = 0
                    For i As Integer = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            If pbX.Value < pbX.Maximum Then
                                pbX.Value = pbX.Value + 1
                            Else
                                Load_NextPb(SelectedDevices, SizeBlock)
                            End If
                            Errx = Get_Events(1, xdevice(i), s1, GesEvents, LastBlock, OutdateCounter)
                            If Errx = True Then
                                ' Did_TagEventsInDB ends as the index of the last device whose
                                ' phase 1 succeeded, or 0 if none, and is passed to Do_WaitData
                                ' with the command.
                                Did_TagEventsInDB = i
                                xdevice(i).Step1Done = True
                                ' Becomes True once a successful device has an IP address, and
                                ' then stays True.
                                If DOMCOM1.IPDeviceIncluded = False Then
                                    DOMCOM1.IPDeviceIncluded = (xdevice(i).IP_Adresse <> "")
                                End If
                            End If
                            If CancelRequest = True Then
                                xLfdNr = -1
                                GoTo _999
                            ElseIf Errx = False Then
                                ' A failed device is marked "error" so later rounds skip it, and
                                ' the caption is rebuilt to show it.
                                Error2 = True
                                xdevice(i).DeviceTypDesc = "error"
                                xxdev = Build_xxDev(TaggedDevices)
                                SetLabelCaption(lblEventInfo, xxdev & ELS_5.LG(626) & vbCrLf & ELS_5.LG(611))
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        End If
                    Next i

                    Do_WaitData(s1, Did_TagEventsInDB)
                    '------------------------------------------------------
                    Y1 = False
                    For i As Integer = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            Errx = Get_Events(2, xdevice(i), s1, GesEvents, LastBlock, OutdateCounter)
                            If CancelRequest = True Then
                                xLfdNr = -1
                                GoTo _999
                            ElseIf Errx = True Then
                                ' A device that returned events adds GesEvents to d and LastBlock
                                ' to e, and stays "ok" for another round. A device that returned
                                ' none is marked "done".
                                If GesEvents <> 0 Then
                                    Y1 = True
                                    incrI(d, GesEvents)
                                    incrI(e, LastBlock)
                                Else
                                    xdevice(i).DeviceTypDesc = "done"
                                End If
                            Else
                                Error2 = True
                                xdevice(i).DeviceTypDesc = "error"
                                xxdev = Build_xxDev(TaggedDevices)
                                SetLabelCaption(lblEventInfo, xxdev & ELS_5.LG(626) & vbCrLf & ELS_5.LG(611))
                                DoEvents(False)
                            End If
                        End If
                    Next i
                    '-----------------------------------------------------
                    If Y1 = False Then
                        ' A round with no events ends the loop, except in "W" mode. There the
                        ' devices are set back to "ok" and the rounds go on with "V", ending when
                        ' a round again returns nothing.
                        If s1 <> "W" Then Exit Do
                        ' Blocklength 22
                        Errx = False
                        For i As Integer = 1 To TaggedDevices
                            Select Case xdevice(i).DeviceTypDesc
                                Case "done"
                                    xdevice(i).DeviceTypDesc = "ok"
                                    Errx = True
                                Case "ok"
                                    Errx = True
                            End Select
                        Next
                        If Errx = False Then Exit Do
                        s1 = "V"
                    End If
                Loop
                '-----------------------------------------------------
                SetLabelCaption(lblEventInfo, vbCrLf & "..........")

                If d = 0 Then
                    If Error2 = False Or Get_Ok_Devices(TaggedDevices) > 0 Then
                        MsgBox1(ELS_5.LG(623), MsgBoxStyle.Information, "")
                    End If
                    xLfdNr = -1
                Else
                    If d = 1 Then
                        zCaption = ELS_5.LG(624)
                    Else
                        zCaption = using1I(ELS_5.LG(625), d)
                    End If
                    ' The extra lines use LG(627) or LG(628), and the out-of-date count with its
                    ' date range is added only when cc is above 1. Example: d = 50 and e = 45 give
                    ' cc = 5.
                    cc = d - e
                    If cc > 0 Then
                        If cc = 1 Then
                            zCaption = zCaption & vbCrLf & ELS_5.LG(627)
                        Else
                            zCaption = zCaption & vbCrLf & using1I(ELS_5.LG(628), cc)
                            If OutdateCounter > 0 Then
                                z = DateIntegerToGr(xValidDate) & "..." & DateIntegerToGr(xActualDate)
                                If OutdateCounter = 1 Then
                                    zCaption = zCaption & vbCrLf & using1S(ELS_5.LG(947), z)
                                Else
                                    zCaption = zCaption & vbCrLf & using2S(ELS_5.LG(948), OutdateCounter, z)
                                End If
                            End If
                        End If
                    End If
                    MsgBox1(zCaption, MsgBoxStyle.Information, "")
                    ' When e is 0, xLfdNr is set to -1 after the message.
                    If e = 0 Then
                        xLfdNr = -1
                    End If

                End If
                ' With EXTERN_KOMGEH set, AppendLogZutritt runs after the summary.
                If EXTERN_KOMGEH Then
                    AppendLogZutritt()
                End If
            End If
        End If
' Cleanup shared by the normal end, a cancel and errors: pbX is released and the extra bars are
' unloaded, highest first.
_999:
        ' -----------------------------------------------------
        pbX = Nothing
        If pbCnt > 0 Then
            For i As Integer = pbCnt To 1 Step -1
                pbEvents.Unload(i)
            Next
            pbCnt = 0
        End If
        ' ---------------------------------------------
        Read_TaggedDevices = Not (CancelRequest Or Error2)

999:
    End Function

    ''' <summary>
    ''' Dials modem ModemNr, reads its devices through Read_TaggedDevices and hangs up. It returns
    ''' the readout result, or False when preparation, the dial command or a cancel ends it early.
    ''' Timer1 moves the first bar once per second to show elapsed time while the link layer waits.
    ''' </summary>
    Private Function DialAndRead(ByVal ModemNr As Integer, ByVal Wait8s As Boolean) As Boolean
        Dim initZdo As CONSTS.ModemType
        initZdo.Initialize()

        CancelRequest = False
        Dim z As String = ""
        '------------------------------------------------------------
        If Prepare_Modem(initZdo, ModemNr, True) = False Then GoTo 999
        '------------------------------------------------------------
        SetLabelCaption(lblEventInfo, vbCrLf & using1S(ELS_5.LG(832), initZdo.DeviceDesc) & "..." & vbCrLf & initZdo.DialNumber)
        pbEvents(0).Value = 0
        ' CInt(True) is -1 and Abs makes it 1, so the bar runs 68 ticks with the 8-second wait and
        ' 60 without it.
        pbEvents(0).Maximum = 60 + Math.Abs(CInt(Wait8s)) * 8
        Timer1.Interval = 1000
        Timer1.Enabled = True
        System.Windows.Forms.Application.DoEvents()
        ' Read_ModemDevices asks for the 8-second wait before every modem after the first.
        If Wait8s = True Then
            DOMCOM1.dalvobex.WaitCancel(8000)
            If CancelRequest = True Then
                Timer1.Enabled = False
                GoTo 999
            End If
        End If
        '-- Commandeingabe -----------------------------------------------------
        If Send_DomCom(initZdo.xIP, initZdo.xPort, initZdo.DeviceTyp, initZdo.DeviceSNumber, initZdo.DeviceDesc, "&", 0, 0, False, z) = False Then
            Timer1.Enabled = False
            GoTo 999
        End If
        If CancelRequest = True Then
            Timer1.Enabled = False
            GoTo 99
        End If
        SetLabelCaption(lblEventInfo, z)
        ' Type "0B" waits 2 seconds after dialling; other types wait 4.
        If initZdo.DeviceTyp = "0B" Then
            DOMCOM1.dalvobex.WaitCancel(2000)
        Else
            DOMCOM1.dalvobex.WaitCancel(4000)
        End If
        Timer1.Enabled = False
        If CancelRequest = True Then
            GoTo 99
        End If
        '-- Dialing ------------------------------------------------------------
        DOMCOM1.ModemProgIsActive = True
        ' ModemProgIsActive makes Read_TaggedDevices route every device over the modem's IP and
        ' port, and it is cleared right after.
        Dim mReturn As Boolean = Read_TaggedDevices(CStr(ModemNr))
        DOMCOM1.ModemProgIsActive = False
        DialAndRead = mReturn
99:
        SetLabelCaption(lblEventInfo, vbCrLf & using1S(ELS_5.LG(834), initZdo.DeviceDesc) & "...")
        pbEvents(0).Value = 0
        pbEvents(0).Maximum = 60
        Timer1.Interval = 1000
        Timer1.Enabled = True
        System.Windows.Forms.Application.DoEvents()

        ' Hang-up with "%": the form is disabled and Esc hidden so this step cannot be cancelled.
        ' On success the reply is shown, the dalvobex cancel flag is cleared and the routine waits
        ' 1 second.
        Me.Enabled = False
        cmdEsc.Visible = False
        System.Windows.Forms.Application.DoEvents()
        If Send_DomCom(initZdo.xIP, initZdo.xPort, initZdo.DeviceTyp, initZdo.DeviceSNumber, initZdo.DeviceDesc, "%", 0, 0, False, z) = True Then
            SetLabelCaption(lblEventInfo, vbCrLf & RemoveDblCrLf(z))
            DOMCOM1.dalvobex.Cancel_Request = False
            DOMCOM1.dalvobex.WaitCancel(1000)
        End If
        Timer1.Enabled = False
        cmdEsc.Visible = True
        Me.Enabled = True
        ' ------------------------------------------------------------
999:
        SetLabelCaption(lblEventInfo, vbCrLf & "..........")
        ' Redo_Comm runs when initZdo.RedoComm is set.
        If initZdo.RedoComm Then
            Redo_Comm(initZdo)
        End If
        pbEvents(0).Value = 0
    End Function

    ''' <summary>
    ''' Dials each modem listed in selectF.lvX in order, then clears the list. An empty list returns
    ''' True. After a failure with modems left, the user is asked once with LG(830), and Yes cancels
    ''' the rest with False. A failure of the last modem also returns False.
    ''' </summary>
    Private Function Read_ModemDevices() As Boolean
        If selectF.lvX.ListItems.Count = 0 Then Return True
        Dim ModemNumber As Integer
        Read_ModemDevices = True
        Dim msgYesNo As Boolean
        With selectF.lvX
            For i As Integer = 1 To .ListItems.Count
                ' The item texts hold the modem numbers. ListItems is indexed from 0 while i
                ' counts from 1.
                ModemNumber = valI(.ListItems(i - 1).Text, False)
                Dim d3 = DialAndRead(ModemNumber, i > 1)
                If d3 = False Then
                    ModemError = True
                    If i < .ListItems.Count Then
                        ' msgYesNo records a No answer, so later failures continue without asking
                        ' again.
                        If msgYesNo = False Then
                            If MsgBox1(ELS_5.LG(830), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                                CancelRequest = True
                                Read_ModemDevices = False
                                Exit For
                            Else
                                msgYesNo = True
                            End If
                        End If
                    Else
                        ' last modem
                        Read_ModemDevices = False
                    End If
                End If
            Next
            .Clear(False)
        End With
    End Function
    ''' <summary>
    ''' Sets the cancel flags in DOMCOM1, in the form and in dalvobex, and shows the wait cursor
    ''' until the readout reaches a check.
    ''' </summary>
    Private Sub InitCancel()
        DOMCOM1.DC_CancelRequest = True
        CancelRequest = True
        MousePointer = 11
        If DOMCOM1.dalvobex.Cancel_Request = False Then
            DOMCOM1.dalvobex.Cancel_Request = True
        End If
    End Sub
    ''' <summary>
    ''' Esc cancels the running readout; DialogResult None keeps the form open until eventF_Shown
    ''' finishes.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        InitCancel()
        System.Windows.Forms.Application.DoEvents()
        Me.DialogResult = DialogResult.None
    End Sub

    Private Sub eventF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                ' F1 without modifier keys opens help context 6210, the number also passed to
                ' ChooseDevices_lv for the handheld device choice.
                els5F.ShowHelpContextID(6210)
        End Select
    End Sub
    ''' <summary>
    ''' Runs the whole readout once the form is visible, then closes the form with OK. xLfdNr is
    ''' taken from Get_Last_LfdNr first. It becomes -1 if it is still set at the end and
    ''' Get_Last_LfdNr returns the same number.
    ''' </summary>
    Private Sub eventF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim aAusseMode As Boolean

        ModemError = False

        CancelRequest = False
        SetLabelCaption(lblEventInfo, vbCrLf & "..........")
        Me.Refresh()
        MousePointer = 11
        xLfdNr = Get_Last_LfdNr()
        ' With AUSSENSTELLEN set, the modems are read first. The Tag list is then read when the
        ' modem run succeeded, and skipped after a cancel or with an empty Tag. Otherwise it is
        ' read only when the user answers other than Yes to LG(830).
        If AUSSENSTELLEN = True Then
            If Read_ModemDevices() = True Then
                aAusseMode = True
            ElseIf CancelRequest = True Then
                aAusseMode = False
            ElseIf CStr(Me.Tag) = "" Then
                aAusseMode = False
            ElseIf MsgBox1(ELS_5.LG(830), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                aAusseMode = True
            End If
        Else
            aAusseMode = True
        End If
        If aAusseMode = True Then
            If CStr(Me.Tag) <> "" Then
                ' LoopActive is forced True during the readout and put back afterwards.
                Dim xLoopActive As Boolean = LoopActive
                LoopActive = True
                Read_TaggedDevices(CStr(Me.Tag))
                LoopActive = xLoopActive
            End If
        End If
        If xLfdNr <> -1 Then
            If Get_Last_LfdNr() = xLfdNr Then xLfdNr = -1
        End If
        MousePointer = 0
        pause(200)
        ' ulOk lets eventF_FormClosing allow the close that DialogResult OK triggers.
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = DialogResult.OK
    End Sub
    ''' <summary>
    ''' One-time setup guarded by FormLoaded. It marks the form as loading so closes are refused,
    ''' centres it on the parent 40 units higher and sets the captions.
    ''' </summary>
    Private Sub eventF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            ' ---------------------------------------------------------
            CenterToParent()
            Top -= 40
            Me.Text = ELS_5.ELS5_INFO & ELS_5.LG(629)
            lblEventInfo.Text = ""
            cmdEsc.Text = ELS_5.LG(10)
        End If
    End Sub
    ''' <summary>
    ''' While UnloadMode is ulLoading, each close request is refused. With cursor 13 a readout is
    ''' running, and the request starts a cancel instead.
    ''' </summary>
    Private Sub eventF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Select Case UnloadMode
            Case CONSTS.UnloadModeEnum.ulLoading
                If MousePointer = 13 Then
                    ' Cancel_Request
                    InitCancel()
                End If
                e.Cancel = True
        End Select
    End Sub
    ''' <summary>
    ''' Clearing FormLoaded makes Unload return at once after disposal.
    ''' </summary>
    Private Sub eventF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
    ''' <summary>
    ''' Moves the first bar one step per tick and stops the timer when the bar is full; DialAndRead
    ''' sets a 1000 ms interval.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Timer1.Enabled = True Then
            If pbEvents(0).Value < pbEvents(0).Maximum Then
                pbEvents(0).Value += 1
            Else
                ' Dauerschleife verlassen
                Timer1.Enabled = False
            End If
        End If
    End Sub
End Class
