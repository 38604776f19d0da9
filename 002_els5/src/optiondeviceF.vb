' A modal dialog that offers up to four actions on the devices selected in the main form's lv2
' list. Its radio array optDevice holds design-time item 0 plus items 1 to 3, which are created at
' load. On load, CheckItems_lv2 classifies each selected device by its two-character type code and
' by the selected tree node, and its three flags enable or disable the options; the first enabled
' option is then checked. OK passes the checked index to Option_Devices_lv2, which asks for
' confirmation and runs ExecuteOption once per selected item. MousePointer doubles as a busy flag:
' while it is nonzero, OK does nothing, Esc leaves the dialog open and closing is cancelled.
Option Strict Off
Option Explicit On
Friend Class optiondeviceF
    Inherits System.Windows.Forms.Form
    '===========================================================================================
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing store for MousePointer; a nonzero value means an operation is running.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set by Option_Devices_lv2 after status changes; when Esc closes the dialog, it triggers a
    ''' tree refresh on the main form. Load resets it.
    ''' </summary>
    Private RefreshNeeded As Boolean
    '===========================================================================================
    Private FormLoaded As Boolean
    Public Sub Unload()
        '-------------------------------------------------------------------------------------------
        If Not FormLoaded Then Exit Sub
        ' Removes the runtime-created radio buttons from 3 down to 1, leaving design-time item 0
        ' in place.
        For i As Short = 3 To 1 Step -1
            optDevice.Unload(i)
        Next i
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    ''' <summary>
    ''' Maps the cursor codes 0, 11 and 13 to Default, WaitCursor and AppStarting; any other value
    ''' raises error 5 without storing a cursor, though the field is already updated.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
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
                    Err.Raise(Number:=5)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Computes the enable flags for options 0, 1 and 3. An early Exit Sub (failed type lookup or a
    ''' network-manager abort) leaves the flags as the caller passed them, which is False from Load,
    ''' so only option 2 stays enabled.
    ''' </summary>
    Private Sub CheckItems_lv2( _
                ByRef ok0 As Boolean, _
                ByRef ok1 As Boolean, _
                ByRef ok3 As Boolean)
        '---------------------------------------------------------------------------------------
        Dim v, v2, Geraetetyp As String
        Dim i, DeviceNr As Integer
        Dim cntOpened, cntOpenClosed, cntOpenWindow As Integer
        Dim cntOpenDoor, cntOpenGate, cntLockDoor As Integer, cntOpenOthers As Integer
        Dim cntOpenLinpt, cntOpenNoLinpt As Integer
        Dim AbortOperation, IsHX1, IsMX1 As Boolean
        Dim AbortPRO, AbortNet As Boolean
        '------------------------------------------------------------------------------------
        ' Check Devices
        '------------------------------------------------------------------------------------
        With My.Forms.els5F.lv2
            For i = 0 To .SelectCount - 1
                v = .SelectedItems.Item(i).Name
                ' For an item named "K_15_42", Mid(v,3,2) gives type "15" and Mid(v,6) gives
                ' device number 42.
                Geraetetyp = Mid(v, 3, 2)
                DeviceNr = valI(Mid(v, 6), False)
                '--------------------------------------------------------------------------------
                v2 = ""
                ' Type "42" is resolved to its real type through the DeviceTyp entry of the
                ' device's other data; if the lookup fails, the whole check stops.
                If Geraetetyp = "42" Then
                    If Not Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", v2, "") Then Exit Sub
                Else
                    v2 = Geraetetyp
                End If
                '--------------------------------------------------------------------------------
                Select Case v2 'meine Geraetetypen
                    ' Gates, doors and the "other" group are counted but do not add to cntOpened,
                    ' and any of them later forces ok0 False.
                    Case "04", "05", "06", "07", "08", "09" 'alle Schranken
                        incrI(cntOpenGate, 1)
                    Case "0A", "0B" 'Tuer
                        incrI(cntOpenDoor, 1)
                    Case "0E", "24", "31", "33", "35", "3D", "63" 'andere gerät
                        incrI(cntOpenOthers, 1)
                    Case "14"
                        incrI(cntOpenWindow, 1)
                        incrI(cntOpened, 1)
                    Case "15"
                        incrI(cntOpenClosed, 1)
                        incrI(cntOpened, 1)
                    Case "16"
                        incrI(cntLockDoor, 1)
                        incrI(cntOpened, 1)
                    Case "32", "34", "36", "3C", "3E", "3F" 'ak/blz Geräte steuerbar über LINPT
                        incrI(cntOpenLinpt, 1)
                        incrI(cntOpened, 1)
                    Case "21", "40", "41", "49", "4D" 'ak/blz Geräte nicht steuerbar über LINPT
                        ' These types block the operation whenever the online line is active.
                        AbortOperation = ELSLINE_ONLINE2
                        incrI(cntOpenNoLinpt, 1)
                        incrI(cntOpened, 1)
                    Case "22", "47", "4B", "4F" 'ak/blz Geräte nicht steuerbar über LINPT
                        If ELSLINE_ONLINE2 Then
                            If Not AbortOperation Then
                                ' The PRO check runs only while nothing has aborted yet; AbortPRO
                                ' stops the whole check, and a plain failure only marks the
                                ' operation aborted.
                                Dim OK As Boolean = AES_NetManager_PRO_OK(DeviceNr, AbortPRO)
                                If AbortPRO Then
                                    Exit Sub
                                ElseIf Not OK Then
                                    AbortOperation = True
                                End If
                            End If
                        End If
                        incrI(cntOpenNoLinpt, 1)
                        incrI(cntOpened, 1)
                    Case Else
                        incrI(cntOpened, 1)
                End Select
                '--------------------------------------------------------------------------------------
                If ELSLINE_ONLINE2 Then
                    If Not AbortOperation Then
                        ' This uses the raw list type rather than v2, so a resolved type-42 device
                        ' never reaches this check.
                        Select Case Geraetetyp
                            Case "11", "12", "13", "15", "16", "18", "32", "34", "36", "3C", "3E", "3F"
                                Dim OK As Boolean = AES_NetManager_OK(DeviceNr, IsHX1, AbortNet)
                                If AbortNet Then
                                    Exit Sub
                                ElseIf Not OK Then
                                    ' A failed network-manager check aborts only when it reports
                                    ' an HX1 device.
                                    If IsHX1 Then
                                        AbortOperation = True
                                    End If
                                End If
                        End Select
                    End If
                End If
                '--------------------------------------------------------------------------------
            Next i
        End With
        '------------------------------------------------------------------------------------
        v = My.Forms.els5F.tv1.SelectedNode.Name
        ' IsHX1 is recomputed here from the tree node prefix, replacing the value returned by the
        ' network check.
        IsHX1 = InStr(1, v, "tvlv-geraet_HX_") = 1
        IsMX1 = InStr(1, v, "tvlv-geraet_MX_") = 1
        ' At least one Device is selected
        ok0 = cntOpened > 0
        ' For example, one type-15 device and one door give cntOpened = 1 and cntOpenDoor = 1, so
        ' ok0 is False.
        If ok0 Then ok0 = cntOpenGate = 0 And cntOpenDoor = 0 And cntOpenOthers = 0
        If ok0 Then ok0 = Not (IsHX1 Or IsMX1 Or AbortOperation)
        ' One or more selected device(s) are Closed
        ok1 = Not (IsHX1 Or IsMX1 Or AbortOperation)
        ' ok3 requires ok0 and no windows. If any closed, lock-door, LINPT or non-LINPT device is
        ' present, IRDongle2 must also be 0; with ok0 True, one type-15 device and IRDongle2 = 1,
        ' ok3 is False.
        ok3 = (ok0 And cntOpenWindow = 0)
        If ok3 AndAlso (cntOpenClosed > 0 Or cntLockDoor > 0 Or cntOpenLinpt > 0 Or cntOpenNoLinpt > 0) Then
            ok3 = (IRDongle2 = 0)
        End If
        '------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Returns True only when the chosen action reaches its end; every early Exit Function returns
    ''' the default False. CancelDone is set when the user cancels the line selection, and the
    ''' caller then stops the batch.
    ''' </summary>
    Private Function ExecuteOption( _
        ByVal xItem As System.Windows.Forms.ListViewItem, _
        ByVal Index As Short, _
        ByVal CheckAk As Boolean, _
        ByRef CancelDone As Boolean _
        ) As Boolean
        '------------------------------------------------------------------------------------
        Dim DeviceNr, xLineNr, OldLineNr As Integer
        Dim Cmd As String, GruppenNr As String
        Dim xDatabaseName, xFieldNames, SQLwhere, SQLorderby As String, XRows, XCols As Integer
        Dim RowsRead As Integer, ReadCancel As Boolean
        Dim IsModem As Boolean
        Dim data(,) As String, xID As String
        Dim ZuoDevice As New CONSTS.ZuoDeviceType
        ZuoDevice.Initialize()
        '------------------------------------------------------------
        Dim AbortOperation As Boolean
        Dim x As Boolean
        Dim OK As Boolean
        GruppenNr = ""
        '------------------------------------------------------------
        DeviceNr = valI(Mid(xItem.Name, 6), False)
        'Select Ip Informations
        '-------------------------------------------------------
        xDatabaseName = "quadalin.VDevices"
        xFieldNames = "DeviceTyp,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,Status,MandantNr"
        ' The filter is built from the integer device number parsed from the item name.
        SQLwhere = "where DeviceNr=" & DeviceNr
        SQLorderby = ""
        XCols = 8
        XRows = 1
        ' The code reads the row 1-based in field order: column 1 is DeviceTyp, 3 LeserNr, 4 and 5
        ' host and port, 6 Beschreibung, 7 Status and 8 MandantNr.
        ReDim data(XRows, XCols)
        x = ReadXRowsXFields(xDatabaseName, xFieldNames, SQLwhere, SQLorderby, XCols, XRows, data, 100, RowsRead, ReadCancel, 0, 0)
        If Not x Then
            data = Nothing
            Exit Function
        End If
        'Lesen der Attribute nicht möglich
        If RowsRead = 0 Then
            Call MsgBoxDbg(using1S(LG(136), SQLwhere), MsgBoxStyle.Exclamation, "")
            data = Nothing
            Exit Function
        End If
        ' With CheckAk set, a device whose Status is not "1" is skipped silently and counted as a
        ' failure by the caller.
        If CheckAk AndAlso data(1, 7) <> "1" Then
            data = Nothing
            Exit Function
        End If
        ' An empty LeserNr is replaced by a label plus the device number, for use in messages.
        If data(1, 3) = "" Then
            xID = LG(169) + ": " + CStr(DeviceNr)
        Else
            xID = data(1, 3)
        End If
        ' XText is appended to every error message below so the user can see which device failed.
        Dim XText = vbCrLf + using2S(LG(259), data(1, 6), xID)
        Dim Mandant As Integer = valI(data(1, 8), False)
        '----------------------------------
        ' get zuo ger yp
        Get_Device_Zuordnung(DeviceNr, ZuoDevice, AbortOperation)
        ' If the assignment lookup aborts, the function returns False without any message.
        If AbortOperation Then
            '   --------------
        Else
            ' set OpenOption
            IsModem = ZuoDevice.IsModem Or ZuoDevice.IsProgramer
            Select Case Index
                Case 1
                    ' Option 1 changes the status only for devices with Status "0"; other devices
                    ' go straight to the R1 command.
                    If data(1, 7) = "0" Then
                        ' The action is refused when the device is assigned to another device that
                        ' is not an area.
                        If ZuoDevice.DeviceNr > 0 And Not ZuoDevice.IsArea Then
                            If ZuoDevice.IsModem Then
                                Call MsgBox1(LG(814) + XText, MsgBoxStyle.Exclamation, "")
                            Else
                                Call MsgBox1(LG(260) + XText, MsgBoxStyle.Exclamation, "")
                            End If
                            Exit Function
                        End If

                        ' An existing line number is used when there is one; otherwise the user
                        ' picks one, and cancelling ends the whole batch through CancelDone.
                        xLineNr = Get_LineNr(DeviceNr, AbortOperation)
                        '   --------------    
                        If AbortOperation Then
                            Exit Function
                        ElseIf xLineNr = 0 Then
                            xLineNr = Select_LineNr(DeviceNr, "", "", AbortOperation, CancelDone)
                            '   --------------              
                            If AbortOperation Or CancelDone Then Exit Function
                        End If
                        '   --------------
                        If Not SetDeviceStatus(xItem, DeviceNr, 1, xLineNr, bediener, Mandant, False, False, OK) Then
                            Call MsgBox1(LG(261) + XText, MsgBoxStyle.Exclamation, "")
                            Exit Function
                        End If
                        If Not OK Then Exit Function
                    End If

                    Send_OnlineCmd("R1", DeviceNr, 0, "1", True, 0, False)

                Case 2
                    ' The old line number is read before the status is set to 0 with line -1, so
                    ' the following R1 "0" command can target that old line.
                    OldLineNr = Get_LineNr(DeviceNr, AbortOperation)
                    xLineNr = -1
                    If Not SetDeviceStatus(xItem, DeviceNr, 0, xLineNr, bediener, Mandant, False, False, OK) Then
                        Call MsgBox1(LG(262) + XText, MsgBoxStyle.Exclamation, "")
                        Exit Function
                    End If
                    Send_OnlineCmd("R1", DeviceNr, 0, "0", True, OldLineNr, False)
                    ' OK is checked only after the command is sent, so the command goes out even
                    ' when the status call reports not OK.
                    If Not OK Then Exit Function

                Case 3
                    Cmd = "M"
                    ' With the online line active and a non-modem device, an online TU command is
                    ' queued; otherwise DEVICE2 is called with the stored host, port, type,
                    ' number, reader and description.
                    If ELSLINE_ONLINE2 And Not IsModem Then
                        Send_OnlineCmd("TU", DeviceNr, 0, "null", True, 0, False)
                    Else
                        If Not DEVICE2.OpenDoorOnline1(data(1, 4), data(1, 5), data(1, 1), DeviceNr, data(1, 2), data(1, 6)) Then
                            Call MsgBox1(LG(192) + XText, MsgBoxStyle.Exclamation, "")
                            Exit Function
                        End If
                    End If
                ' This branch also handles index 0, the option that Option_Devices_lv2 prepares
                ' with Prepare_Sommerzeit.
                Case Else
                    Cmd = "D"
                    If ELSLINE_ONLINE2 And Not IsModem Then
                        Send_OnlineCmd("SZ", DeviceNr, 0, "null", True, 0, False)
                    Else
                        If Not DOMCOM1.Send_DomCom(data(1, 4), data(1, 5), data(1, 1), data(1, 2), data(1, 6), Cmd, -1, 0, False, GruppenNr) Then
                            Call MsgBox1(LG(193) + XText, MsgBoxStyle.Exclamation, "")
                            Exit Function
                        End If
                    End If
            End Select
            ExecuteOption = True
        End If
    End Function
    ''' <summary>
    ''' Confirms the chosen action, runs ExecuteOption for each selected item in order, then sends
    ''' follow-up commands and shows a summary.
    ''' </summary>
    Private Sub Option_Devices_lv2( _
        ByVal lv2 As cyvilor.ctrl_lv, _
        ByVal Index As Short _
        )
        '------------------------------------------------------------------------------------
        Dim ErrorOccured, AtLeastOneDeviceExecuted As Boolean
        Dim v As String, DeviceNr As Integer, i, SelectRows As Integer
        Dim CheckAk As Boolean = True
        Dim CancelDone As Boolean
        '------------------------------------------------------------------------------------
        SelectRows = lv2.SelectCount
        ' An empty selection only beeps.
        If SelectRows = 0 Then
            Call BeepZ()
            Exit Sub
        End If
        Select Case Index
            Case 1
                v = using1S(LG(263), My.Forms.els5F.lblTitle.Text)
                ' Option 1 turns off the Status check in ExecuteOption and the summary messages at
                ' the end.
                CheckAk = False
            Case 2
                v = using1S(LG(264), My.Forms.els5F.lblTitle.Text)
            Case 3
                v = using1S(LG(265), My.Forms.els5F.lblTitle.Text)
            Case Else
                ' Every index other than 1 to 3 needs Prepare_Sommerzeit to succeed first; if it
                ' fails, the user is not asked to confirm.
                If Not Prepare_Sommerzeit() Then Exit Sub
                v = using1S(LG(266), My.Forms.els5F.lblTitle.Text)
        End Select
        '   -----------
        If MsgBox1(v, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") _
                        <> MsgBoxResult.Yes Then Exit Sub
        '   -----------
        For i = 0 To lv2.SelectCount - 1
            '   --------------
            If Me.ExecuteOption(lv2.SelectedItems.Item(i), Index, CheckAk, CancelDone) Then
                AtLeastOneDeviceExecuted = True
            Else
                ' Skipped devices, such as a Status mismatch, also count as errors here.
                ErrorOccured = True
            End If
            '   --------------
            If CancelDone Then Exit For
        Next
        '   -----------
        Select Case Index
            Case 1, 2
                ' After a status change, one general R1 command is sent; with several lines, each
                ' selected device also gets an R3 command.
                Send_OnlineCmd("R1", 0, 0, "null", True, 0, False)
                If MultiLine And xLineCount > 1 Then
                    For i = 0 To lv2.SelectCount - 1
                        DeviceNr = valI(Mid(lv2.SelectedItems.Item(i).Name, 6), False)
                        Send_OnlineCmd("R3", DeviceNr, 0, "null", True, 0, False)
                    Next
                End If
                '    --------------------
                If AtLeastOneDeviceExecuted Then
                    ' A tree refresh is not flagged for HX/MX lists or area device lists.
                    Select Case My.Forms.els5F.lv1.lKey
                        Case "tvlv-geraet_HX", "tvlv-geraet_MX"
                            'OK
                        Case Else
                            If Not IsAreaDeviceList Then
                                RefreshNeeded = True
                            End If
                    End Select
                End If
                '    --------------------
            Case Else
                ' For options 0 and 3 the dialog waits 1000 units of pause before continuing.
                pause(1000)
        End Select
        '------------------------------------------------------------------------------------
        If CheckAk Then
            If AtLeastOneDeviceExecuted Then
                If ErrorOccured Then
                    v = LG(267) & vbCrLf
                    v = v & LG(268)
                    Call MsgBox1(v, MsgBoxStyle.Information, "")
                End If
            Else
                v = LG(269) & vbCrLf
                v = v & LG(270)
                Call MsgBox1(v, MsgBoxStyle.Information, "")
            End If
        End If
    End Sub
    ''' <summary>
    ''' While busy, DialogResult None keeps the dialog open; otherwise any pending refresh is run
    ''' before cancelling.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        '-------------------------------------------------------------------------------------------
        If MousePointer <> 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        Else
            If RefreshNeeded Then
                Call My.Forms.els5F.Refresh_tv1(False, True, False)
            End If
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    ''' <summary>
    ''' Sets the wait cursor, which also marks the form busy, for the length of the run. If no
    ''' option is checked, index 0 is used.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        '-------------------------------------------------------------------------------------------
        Dim i As Short, iFunctionIndex As Short
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        '---------------------------------------------
        For i = 0 To 3
            If optDevice.Item(i).Checked Then
                iFunctionIndex = i
                Exit For
            End If
        Next i
        Call Option_Devices_lv2(My.Forms.els5F.lv2, iFunctionIndex)
        '---------------------------------------------
        MousePointer = 0
    End Sub
    ''' <summary>
    ''' F1 without modifiers opens help context 0; combinations with Shift, Ctrl or Alt are ignored.
    ''' </summary>
    Private Sub optiondeviceF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '-------------------------------------------------------------------------------------------
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                Call My.Forms.els5F.ShowHelpContextID(0)
        End Select
    End Sub
    Private Sub optiondeviceF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
    ''' <summary>
    ''' Creates radio buttons 1 to 3, each placed 24 below the previous one, captions them, and
    ''' enables them from CheckItems_lv2 before checking the first enabled one.
    ''' </summary>
    Private Sub optiondeviceF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '-------------------------------------------------------------------------------------------
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        '-----------------------------------------------------------------------------
        Me.Text = ELS5_INFO & LG(203)
        frmOption.Text = LG(271)
        '----------------------------------------
        Dim i As Short
        For i = 1 To 3
            optDevice.Load(i)
            optDevice(i).Top = optDevice(i - 1).Top + 24
            optDevice(i).Visible = True
        Next i
        optDevice(0).Text = LG(272)
        optDevice(1).Text = LG(273)
        optDevice(2).Text = LG(274)
        optDevice(3).Text = LG(275)
        '----------------------------------------
        '================
        Dim ok0, ok1, ok3 As Boolean
        Call CheckItems_lv2(ok0, ok1, ok3)
        '================
        optDevice(0).Enabled = ok0
        ' Option 1 also requires the database to be online.
        optDevice(1).Enabled = ELSDB_ONLINE1 And ok1
        ' Option 2 is always enabled, so the loop below always checks an option, at index 2 at the
        ' latest.
        optDevice(2).Enabled = True
        optDevice(3).Enabled = ok3
        For i = 0 To 3
            If optDevice(i).Enabled Then
                optDevice(i).Checked = True
                Exit For
            End If
        Next i
        cmdOk.Text = LG(276)
        cmdEsc.Text = LG(277)
        RefreshNeeded = False
    End Sub
    ''' <summary>
    ''' Closing is cancelled while an operation is running.
    ''' </summary>
    Private Sub optiondeviceF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '-------------------------------------------------------------------------------------------
        If MousePointer <> 0 Then eventArgs.Cancel = True
    End Sub
    ''' <summary>
    ''' Clearing the flag lets Load initialise again.
    ''' </summary>
    Private Sub optiondeviceF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
