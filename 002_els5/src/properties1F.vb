' A dialog for editing two groups of settings: three mastercard auto-data checkboxes, packed into
' a bit mask saved under config key "S3", and nine device-protocol checkboxes, packed into a mask
' saved under "S5". Load fills captions and check states from the global flags and stores each
' device box's starting state in its Tag. Shown then locks any device box whose device types
' already exist. The change handlers compare the current boxes with those Tags and with
' AutoDbMasterCard, and enable OK only when something differs. OK writes the changed masks,
' updates the globals and Tags, and then disables itself.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class properties1F
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Records why the form is closing: Load sets ulLoading, Shown resets it to ulUser, Esc and a
	''' failed Shown set ulCancel, and Unload sets ulUnload before calling Close.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Public Overloads Sub Unload()
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub

    Private FormMousePtr As Integer
#Disable Warning BC40000 ' Type or member is obsolete
    ''' <summary>
    ''' Maps the numeric pointer codes 0, 11 and 13 to cursors. Any other value is still stored but
    ''' raises runtime error 5 (invalid procedure call or argument).
    ''' </summary>
    Private Property MousePointer() As Integer
#Enable Warning BC40000 ' Type or member is obsolete
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal newPointer As Integer)
            FormMousePtr = newPointer
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

	''' <summary>
	''' True while Load sets CheckState in code, so the CheckStateChanged handlers that this fires
	''' exit at once instead of judging half-filled boxes.
	''' </summary>
	Private loading As Boolean

	Private Sub chkAutoData_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoData.CheckStateChanged
		Dim i As Short
		Dim W As Integer
		i = chkAutoData.GetIndex(sender)
		
		If loading Then Exit Sub
		
		' Builds the same mask that cmdOk_Click saves: box 0 gives bit 1 (Checked is 1), box 1
		' gives bit 2 and box 2 gives bit 4. For example, boxes 0 and 2 checked gives 1 Or 4 = 5.
		W = chkAutoData(0).CheckState
		If chkAutoData(1).CheckState = System.Windows.Forms.CheckState.Checked Then W = W Or 2
		If chkAutoData(2).CheckState = System.Windows.Forms.CheckState.Checked Then W = W Or 4
		' OK is enabled when the mastercard mask differs from the stored AutoDbMasterCard or any
		' device box differs from its Tag, so this one expression covers both groups.
		cmdOK.Enabled = W <> ELS_5.AutoDbMasterCard Or Not DevicesOk
		
	End Sub

	''' <summary>
	''' True only while every device box still matches the state recorded in its Tag, meaning the
	''' device part has nothing to save.
	''' </summary>
	Private DevicesOk As Boolean
	Private Sub chkDevices_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDevices.CheckStateChanged
		Dim i As Short
		i = chkDevices.GetIndex(sender)
		
		If loading Then Exit Sub
		DevicesOk = True
		For i = 0 To 8
			' After the first mismatch DevicesOk stays False for the rest of the loop. Tag and
			' CheckState both pass through CStr, so the two strings are comparable.
			If DevicesOk Then DevicesOk = (CStr(chkDevices(i).Tag) = CStr(chkDevices(i).CheckState))
		Next i
        ' Re-runs the mastercard check so the OK button reflects both groups after a device box
        ' changes.
        chkAutoData_CheckStateChanged(chkAutoData.Item(0), New System.EventArgs())
		
	End Sub

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult closes the form when it is shown modally.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim i As Short
        Dim W, SAVE_DEVICES As Integer
        Dim OLD_VALUE As Boolean

        ' Every path below, including the failure jumps, ends at L_EXIT, which restores the
        ' default cursor.
        MousePointer = 11

        If Not DevicesOk Then
            W = 0
            ' Boxes 0, 1 and 4 always set one of two bits, so a cleared box still leaves a mark;
            ' the other boxes add a bit only when checked. All nine checked gives &H353D, and all
            ' cleared gives &HA02.
            If chkDevices(0).CheckState <> 0 Then W = W Or &H100 Else W = W Or &H200
            If chkDevices(1).CheckState <> 0 Then W = W Or &H400 Else W = W Or &H800
            If chkDevices(2).CheckState <> 0 Then W = W Or &H1000
            If chkDevices(3).CheckState <> 0 Then W = W Or &H2000
            If chkDevices(4).CheckState <> 0 Then W = W Or &H1 Else W = W Or &H2
            If chkDevices(5).CheckState <> 0 Then W = W Or &H4
            If chkDevices(6).CheckState <> 0 Then W = W Or &H8
            If chkDevices(7).CheckState <> 0 Then W = W Or &H10
            If chkDevices(8).CheckState <> 0 Then W = W Or &H20
            ' When OLD_VALUE is True after the read, the device save is abandoned and the code
            ' jumps to L_EXIT, leaving OK enabled.
            SAVE_DEVICES = valI(Read_VarConfig("S5", OLD_VALUE), False)
            If OLD_VALUE Then GoTo L_EXIT
            ' OLD_VALUE is reused here: it now means the new mask differs from the stored one,
            ' which decides whether message 788 is shown.
            OLD_VALUE = (W <> SAVE_DEVICES)
            ' If the write fails, no global flag or Tag has changed yet, so the dialog still shows
            ' the edit as pending.
            If Not Write_VarConfig("S5", CStr(W), True) Then GoTo L_EXIT
            ' Only boxes that differ from their Tag update their global flag. Each Tag is then
            ' reset, so later comparisons are made against the saved state.
            For i = 0 To 8
                If CStr(chkDevices(i).Tag) <> CStr(chkDevices(i).CheckState) Then
                    If i = 0 Then ' PG1
                        If chkDevices(i).CheckState = 0 Then XXX_PG1_DEVICES = False Else XXX_PG1_DEVICES = True
                    ElseIf i = 1 Then ' PDA
                        If chkDevices(i).CheckState = 0 Then XXX_PDA_DEVICES = False Else XXX_PDA_DEVICES = True
                    ElseIf i = 2 Then ' LESER
                        If chkDevices(i).CheckState = 0 Then XXX_BUT_LESER = False Else XXX_BUT_LESER = True
                    ElseIf i = 3 Then ' LESER
                        If chkDevices(i).CheckState = 0 Then XXX_ACM_LESER = False Else XXX_ACM_LESER = True
                    ElseIf i = 4 Then ' ELS
                        If chkDevices(i).CheckState = 0 Then XXX_ELS_DEVICES = False Else XXX_ELS_DEVICES = True
                    ElseIf i = 5 Then ' OEM
                        If chkDevices(i).CheckState = 0 Then XXX_OEM_DEVICES = False Else XXX_OEM_DEVICES = True
                    ElseIf i = 6 Then ' BUT
                        If chkDevices(i).CheckState = 0 Then XXX_BUT_DEVICES = False Else XXX_BUT_DEVICES = True
                    ElseIf i = 7 Then ' ACM
                        If chkDevices(i).CheckState = 0 Then XXX_ACM_DEVICES = False Else XXX_ACM_DEVICES = True
                    ElseIf i = 8 Then ' PRO
                        If chkDevices(i).CheckState = 0 Then XXX_PRO_DEVICES = False Else XXX_PRO_DEVICES = True
                    End If

                    chkDevices(i).Tag = CStr(chkDevices(i).CheckState)
                End If
            Next i
            ' The notice naming "DOM ELS5" appears only when the saved mask really changed, not
            ' merely when boxes differed from their Tags.
            If OLD_VALUE Then MsgBox1(using1S(LG(788), AddHk("DOM ELS5")), MsgBoxStyle.Information, "")
            DevicesOk = True
        End If

        ' Must build the mask exactly as chkAutoData_CheckStateChanged does, or the OK button
        ' state and the saved value would disagree.
        W = chkAutoData(0).CheckState
        If chkAutoData(1).CheckState = System.Windows.Forms.CheckState.Checked Then W = W Or &H2
        If chkAutoData(2).CheckState = System.Windows.Forms.CheckState.Checked Then W = W Or &H4


        ' Bits 1, 2 and 4 map to insert, delete one and delete all. For example, W = 3 sets insert
        ' and delete one to True and delete all to False.
        If W <> ELS_5.AutoDbMasterCard Then
            If Not Write_VarConfig("S3", CStr(W), True) Then GoTo L_EXIT
            ELS_5.MASTERCARD_INSERT_OK = (W And 1) = 1
            ELS_5.MASTERCARD_DELETE_1_OK = (W And 2) = 2
            ELS_5.MASTERCARD_DELETE_ALL_OK = (W And 4) = 4
            ELS_5.AutoDbMasterCard = W
            ' The notice naming "ELS5 LINE" is shown only when ELSLINE_ONLINE2 is set.
            If ELSLINE_ONLINE2 Then
                MsgBox1(using1S(LG(788), AddHk("ELS5 LINE")), MsgBoxStyle.Information, "")
            End If
        End If


        ' Reached only when every write succeeded; nothing differs any more, so OK is disabled
        ' until the next change.
        cmdOK.Enabled = False

L_EXIT:
        MousePointer = 0

    End Sub

    Private Sub properties1F_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                ' F1 pressed with no Shift, Ctrl or Alt opens help context 1220 through els5F.
                Case System.Windows.Forms.Keys.F1 : My.Forms.els5F.ShowHelpContextID(1220)
            End Select
        End If

    End Sub

    Private Sub properties1F_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)

        ' Enter is turned into Tab to move focus, and the key is marked handled so it is not
        ' processed further.
        If KeyAscii = 13I Then
            System.Windows.Forms.SendKeys.SendWait("{Tab}")
            eventArgs.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Each device box that is still enabled is checked against a quoted, comma-separated list of
    ''' device type codes. If devices of those types exist, the box is disabled so the protocol
    ''' cannot be switched off, and it is checked when its flag is False. Because loading is already
    ''' False, that forced check fires the change handler and leaves OK enabled, so OK can save it.
    ''' </summary>
    Private Sub properties1F_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Dim i As Short
        Dim FEHLER As Boolean
        Dim tmpStr As String
        MousePointer = 11

        ' Repaints the form before the database queries below run.
        Me.Refresh()

        'PG1
        i = 0
        If chkDevices(i).Enabled Then
            tmpStr = "'04','05'" ' sorted !!!
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            ' If the query reports an error, the remaining boxes are skipped and the form closes
            ' with Abort.
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_PG1_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'PDA
        i = 1
        If chkDevices(i).Enabled Then
            tmpStr = "'08','09'"
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_PDA_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'BUT LESER
        i = 2
        If chkDevices(i).Enabled Then
            tmpStr = AddHk("0E")
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_BUT_LESER Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'ACM LESER
        i = 3
        If chkDevices(i).Enabled Then
            tmpStr = AddHk("24")
            ' Builds the same comma-joined form as the literal lists, with each code passed
            ' through AddHk.
            tmpStr = tmpStr & "," & AddHk("31") & "," & AddHk("33") & "," & AddHk("35") & "," & AddHk("3D")
            tmpStr = tmpStr & "," & AddHk("63")
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_ACM_LESER Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'ELS
        i = 4
        If chkDevices(i).Enabled Then
            tmpStr = "'11','12','13'"
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_ELS_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'OEM
        i = 5
        If chkDevices(i).Enabled Then
            tmpStr = "'15'"
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_OEM_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'BUT
        i = 6
        If chkDevices(i).Enabled Then
            tmpStr = "'16'"
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_BUT_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'ACM
        i = 7
        If chkDevices(i).Enabled Then
            tmpStr = "'32','34',"
            tmpStr = tmpStr & "'36','3E','3F'"
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_ACM_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        'END PRO
        i = 8
        If chkDevices(i).Enabled Then
            tmpStr = "'21','22','40','41','42','47','48','28','49','4B','4D','4F', '28', '29'"
            chkDevices(i).Enabled = Not DeviceTypExists(tmpStr, FEHLER)
            If FEHLER Then GoTo FEHLER_ENABLE
            If Not chkDevices(i).Enabled And Not XXX_PRO_DEVICES Then _
                chkDevices(i).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        ' The normal end restores the cursor and marks later closes as user-initiated.
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Exit Sub

FEHLER_ENABLE:
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult here closes the dialog with Abort.
        DialogResult = System.Windows.Forms.DialogResult.Abort
    End Sub

    Private FormLoaded As Boolean
    Private Sub properties1F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Text As String
        Dim tmpStr(3) As String
        Dim i As Short
        ' Makes Load run its setup only once per form instance; the flag is cleared in Disposed.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        loading = True
        With propertiesF
            ' Only X and Y are specified, so the zero width and height are ignored and the form
            ' keeps its size, offset from propertiesF.
            Me.SetBounds(.Left + 12, .Top + 28, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
        End With

        Me.Text = ELS5_INFO & LG(84) & " (2)"
        ' MASTERCARD
        If XXX_PTG_DEVICES Then
            ' The frame stays disabled under PentagonOnly, but the three checkboxes are set again
            ' below.
            frmMastercard.Enabled = Not PentagonOnly
            chkAutoData(0).Enabled = Not PentagonOnly
            chkAutoData(1).Enabled = Not PentagonOnly
            chkAutoData(2).Enabled = Not PentagonOnly
        End If
        frmMastercard.Text = " " & Format2(LG(99), LG(1234)) & " "
        chkAutoData(0).Text = using1S(LG(100), MASTER_CARD)
        chkAutoData(1).Text = using1S(LG(101), MASTER_CARD)
        chkAutoData(2).Text = using1S(LG(102), MASTER_CARD)
        ' Starting states come from the same three flags that cmdOk_Click derives from mask bits
        ' 1, 2 and 4.
        chkAutoData(0).CheckState = CCheckBoxState(CBoolToAbsI(MASTERCARD_INSERT_OK))
        chkAutoData(1).CheckState = CCheckBoxState(CBoolToAbsI(MASTERCARD_DELETE_1_OK))
        chkAutoData(2).CheckState = CCheckBoxState(CBoolToAbsI(MASTERCARD_DELETE_ALL_OK))
        ' These later assignments override the PentagonOnly setting above for the checkboxes,
        ' though not for the frame.
        chkAutoData(0).Enabled = Not PRO_TRSMODE_INDIZIERT
        chkAutoData(1).Enabled = Not PRO_TRSMODE_INDIZIERT
        chkAutoData(2).Enabled = Not PRO_TRSMODE_INDIZIERT

        ' DEVICES
        frmDevices.Text = " " & LG(1233) & " " ' Protocol allowed
        'PG1
        Text = "PG1"
        tmpStr(1) = Format2(LG(561), Text)
        chkDevices(0).Text = tmpStr(1)

        'PDA
        tmpStr(1) = LG(1176)
        chkDevices(1).Text = tmpStr(1)

        'OEM LESER
        tmpStr(1) = Format2(xDeviceTypen(14), LG(242))
        chkDevices(2).Text = tmpStr(1)

        'ACM LESER
        tmpStr(1) = Format2(xDeviceTypen(49), LG(242))
        chkDevices(3).Text = tmpStr(1)

        'ELS
        tmpStr(1) = xDeviceTypen(17)
        tmpStr(2) = xDeviceTypen(18)
        tmpStr(3) = xDeviceTypen(19)
        chkDevices(4).Text = tmpStr(1) & ", " & tmpStr(2) & ", " & tmpStr(3)

        'OEM PRO
        tmpStr(1) = xDeviceTypen(21)
        chkDevices(5).Text = tmpStr(1)

        'OEM BUT
        tmpStr(1) = xDeviceTypen(22)
        chkDevices(6).Text = tmpStr(1)

        'ACM 
        tmpStr(1) = xDeviceTypen(54)
        tmpStr(2) = xDeviceTypen(53)
        chkDevices(7).Text = tmpStr(1) & ", " & tmpStr(2)

        'Modem PRO
        tmpStr(1) = xDeviceTypen(73)
        tmpStr(2) = xDeviceTypen(33)
        chkDevices(8).Text = tmpStr(1) & ", " & tmpStr(2)

        chkDevices(0).CheckState = CCheckBoxState(CBoolToAbsI(XXX_PG1_DEVICES))
        chkDevices(1).CheckState = CCheckBoxState(CBoolToAbsI(XXX_PDA_DEVICES))
        chkDevices(2).CheckState = CCheckBoxState(CBoolToAbsI(XXX_BUT_LESER))
        chkDevices(3).CheckState = CCheckBoxState(CBoolToAbsI(XXX_ACM_LESER))
        chkDevices(4).CheckState = CCheckBoxState(CBoolToAbsI(XXX_ELS_DEVICES))
        chkDevices(5).CheckState = CCheckBoxState(CBoolToAbsI(XXX_OEM_DEVICES))
        chkDevices(6).CheckState = CCheckBoxState(CBoolToAbsI(XXX_BUT_DEVICES))
        chkDevices(7).CheckState = CCheckBoxState(CBoolToAbsI(XXX_ACM_DEVICES))
        chkDevices(8).CheckState = CCheckBoxState(CBoolToAbsI(XXX_PRO_DEVICES))


        ' Records the starting state as the baseline that DevicesOk and the save loop compare
        ' against.
        For i = 0 To 8
            chkDevices(i).Tag = CStr(chkDevices(i).CheckState)
        Next i

        ' With Option Strict Off, 1 converts to True. Boxes 5 to 8 are disabled in their matching
        ' version builds, and Shown skips disabled boxes.
        chkDevices(0).Enabled = 1
        chkDevices(1).Enabled = 1
        chkDevices(2).Enabled = 1
        chkDevices(3).Enabled = 1
        chkDevices(4).Enabled = 1
        chkDevices(5).Enabled = Not OEM_VERSION
        chkDevices(6).Enabled = Not BUT_VERSION
        chkDevices(7).Enabled = Not ACM_VERSION
        chkDevices(8).Enabled = Not PRO_VERSION
        ' The battery button is shown only to a DBA user when PRO devices are enabled.
        cmdBattDepassiv.Visible = UserIsDBA AndAlso XXX_PRO_DEVICES
        ToolTip1.SetToolTip(cmdBattDepassiv, TTText(Format2(LG(1551), xDeviceTypen(73))))
        cmdOK.Text = LG(92)
        cmdEsc.Text = LG(103)

        Array.Clear(tmpStr, 0, tmpStr.Length)

        ' Loading is cleared before this call so the handler really runs; it sets DevicesOk and
        ' the starting OK state, which is disabled when both groups match what is stored.
        loading = False
        Call chkDevices_CheckStateChanged(chkDevices(0), New System.EventArgs())
    End Sub

    Private Sub properties1F_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    Private Sub cmdBattDepassiv_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBattDepassiv.MouseEnter
        ' The tooltip is active only while the pointer is over the button.
        ToolTip1.Active = True
    End Sub

    Private Sub cmdBattDepassiv_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBattDepassiv.MouseLeave
        ToolTip1.Active = False
    End Sub

    Private Sub cmdBattDepassiv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBattDepassiv.Click
        ' The wait cursor covers LoadForm and the 200 pause, and is reset before the modal
        ' ShowDialog. Close runs after the dialog returns.
        MousePointer = 11
        Dim depa As New BatteryDepassivF
        depa.LoadForm()
        Call pause(200)
        MousePointer = 0
        depa.ShowDialog()
        depa.Close()

    End Sub

End Class
