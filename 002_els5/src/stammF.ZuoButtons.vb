' Handles the assignment buttons and some keyboard and layout work of stammF. Two buttons open
' modal assignment dialogs after passing them the current StammNr and StammMandant. The time zone
' button copies the zone selected in lvZzone onto the selected rows of lvRechte, swapping each
' row's icon between its normal and zero-zone variant and disabling the matching assignment
' button. A non-zero MousePointer serves as a busy flag across these handlers, except while
' ExecutingPaste is set. DisableNotMasterCardItems strips the form down for one transponder type,
' and the form KeyDown handler sends function keys through Timer2.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' After the picture handling, focus goes back to the edit box given by txtEditIndex; index 12
    ''' is routed to txtBemerk instead of txtEdit(12).
    ''' </summary>
    Private Sub cmdPicUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPicUser.Click
        Handle_PicUser()
        If txtEditIndex = 12 Then
            xSetFocus(txtBemerk, False)
        Else
            xSetFocus(txtEdit(txtEditIndex), False)
        End If
    End Sub
	
    ''' <summary>
    ''' Opens grantsbitsxxxF modally for the current record. A non-zero MousePointer means another
    ''' action is running, so the click is ignored. Pointer 11 is held for the whole dialog, and the
    ''' reset to 0 at the end lets these handlers run again. The caption of lblAction goes into the
    ''' dialog's Tag, and the record numbers are set before ShowDialog, so both are in place when
    ''' the dialog opens.
    ''' </summary>
    Private Sub cmdSBitsZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSBitsZuo.Click
        If MousePointer <> 0 Then
            Exit Sub
        End If
        MousePointer = 11
        grantsbitsxxxF.Tag = lblAction.Text
        grantsbitsxxxF.Set_StammNr_MandantNr(StammNr, StammMandant)
        grantsbitsxxxF.ShowDialog()
        ' Pending window messages are handled before the dialog is unloaded.
        DoEvents(False)
        grantsbitsxxxF.Unload()
        MousePointer = 0
    End Sub
	
    ''' <summary>
    ''' Same flow as cmdSBitsZuo_Click, for grantabxxF.
    ''' </summary>
    Private Sub cmdABZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdABZuo.Click
        If MousePointer <> 0 Then
            Exit Sub
        End If
		MousePointer = 11
		grantabxxF.Tag = lblAction.Text
		grantabxxF.Set_StammNr_MandantNr(StammNr, StammMandant)
        grantabxxF.ShowDialog()
        DoEvents(False)
		grantabxxF.Unload()
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Writes the time zone selected in lvZzone into column 3 of each selected lvRechte row that
	''' shows a different zone. ZuoErr is the result flag: it is reset at entry and set True only
	''' when either list has no selection, after the handler switches to tab page 2 and focuses the
	''' empty list. During a paste (ExecutingPaste True) the busy check is skipped and the pointer
	''' is not reset at the end.
	''' </summary>
	Private Sub cmdZzoneZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZzoneZuo.Click
		Dim i As Integer
        Dim SelCount As Integer
        Dim Kx As Integer
        Dim NewObj As Integer
        Dim NewZeitzone As Integer
        Dim ErrCode As Boolean
        Dim PasteOk As Boolean
		
		ZuoErr = False
        If ExecutingPaste = False Then
            If MousePointer <> 0 Then
                BeepZ()
                Exit Sub
            End If
        End If
		
		SelCount = lvRechte.SelectCount
		If SelCount = 0 Then
			TabStamm.SelectedTab = _TabStamm_TabPage2
            MsgBox1(LG(515), MsgBoxStyle.Information, "")
            lvRechte.Focus()
			ZuoErr = True
			Exit Sub
		End If
		If lvZzone.SelectCount = 0 Then
			TabStamm.SelectedTab = _TabStamm_TabPage2
            MsgBox1(LG(516), MsgBoxStyle.Information, "")
            lvZzone.Focus()
			ZuoErr = True
			Exit Sub
		End If
		' Copy, paste and the other two buttons are disabled once an assignment goes ahead; this
		' handler does not enable them again.
		cmdCopy.Enabled = False
		cmdPaste.Enabled = False
		cmdForm01.Enabled = False
		cmdHTSPrgChk.Enabled = False
		
        MousePointer = 11
		itmZz = lvZzone.SelectedItem
        ' Column 1 of the zone row holds the zone number. It is parsed only for the zero test; the
        ' text itself is what gets compared and written to column 3.
        NewZeitzone = valI(itmZz.SubItems(1).Text, True)
		' One selected row and several selected rows follow the same rules; the loop further down
		' repeats this block for each selected row.
		If SelCount = 1 Then
			itmDx = lvRechte.SelectedItem
            Kx = itmDx.Index
            NewObj = valI(itmDx.SubItems(1).Text, False)
			' A row that already shows the chosen zone text is left untouched, so assigning the
			' same zone again changes nothing and runs no check.
			If itmDx.SubItems(3).Text <> itmZz.SubItems(1).Text Then
                ' Zone 0 is applied only if Check_Zeitzone0_Ok accepts the row's object number
                ' from column 1; if it refuses, the icon and column 3 stay as they were.
                If NewZeitzone = 0 Then
                    If Check_Zeitzone0_Ok(NewObj, StammNr, ErrCode) = True Then
                        ' Each device icon is swapped for its _ZE0 counterpart. Example: a row
                        ' with ICON_STG_OEM showing zone 3 that is given zone 0 gets
                        ' ICON_STG_OEM_ZE0, column 3 becomes "0", and cmdSBitsZuo is disabled.
                        ' ICON_ZYL_ELS_47 and ICON_ZYL_PRO disable cmdABZuo instead, indexes 69
                        ' and 70 are paired the same way, and any icon not listed becomes
                        ' ICON_NEW_ZE0.
                        Select Case itmDx.ImageIndex
                            Case ICON_KNAUFZYL
                                itmDx.ImageIndex = ICON_KNAUFZYL_ZE0
                            Case ICON_STG_MFS
                                itmDx.ImageIndex = ICON_STG_MFS_ZE0
                            Case ICON_LESEREINHEIT
                                itmDx.ImageIndex = ICON_LESEREINHEIT_ZE0
                            Case ICON_STG_V10
                                itmDx.ImageIndex = ICON_STG_V10_ZE0
                            Case ICON_STG_OEM
                                itmDx.ImageIndex = ICON_STG_OEM_ZE0
                                cmdSBitsZuo.Enabled = False
                            Case ICON_STG_BUT
                                itmDx.ImageIndex = ICON_STG_BUT_ZE0
                            Case ICON_PTG_RDR
                                itmDx.ImageIndex = ICON_PTG_RDR_ZE0
                            Case ICON_STG_ACM
                                itmDx.ImageIndex = ICON_STG_ACM_ZE0
                            Case ICON_PELSAZO
                                itmDx.ImageIndex = ICON_PELSAZO_ZE0
                            Case ICON_ZYL_ELS_47
                                itmDx.ImageIndex = ICON_ZYL_ELS_47_ZE0
                                cmdABZuo.Enabled = False
                            Case ICON_ZYL_PRO
                                itmDx.ImageIndex = ICON_ZYL_PRO_ZE0
                                cmdABZuo.Enabled = False
                            Case 69
                                itmDx.ImageIndex = 70
                            Case ICON_GUARD_28
                                itmDx.ImageIndex = ICON_GUARD_28_ZE0
                            Case Else
                                itmDx.ImageIndex = ICON_NEW_ZE0
                        End Select
                        lvRechte.xSubItems(Kx, 3) = itmZz.SubItems(1).Text
                    End If
                Else
                    ' A row whose Tag is not "---" takes a non-zero zone with no check; only a
                    ' "---" row must pass Check_MaxTransponder for its object number.
                    If CStr(itmDx.Tag) <> "---" Then
                        PasteOk = True
                    Else
                        PasteOk = Check_MaxTransponder(NewObj, StammNr, ErrCode)
                    End If
                    If PasteOk = True Then
                        ' Reverse mapping back to the normal icon. There is no Case Else, so an
                        ' icon outside the list, ICON_NEW_ZE0 among them, is kept as it is. The
                        ' OEM, ELS_47 and PRO cases disable their assignment button only for rows
                        ' tagged "---".
                        Select Case itmDx.ImageIndex
                            Case ICON_KNAUFZYL_ZE0
                                itmDx.ImageIndex = ICON_KNAUFZYL
                            Case ICON_STG_MFS_ZE0
                                itmDx.ImageIndex = ICON_STG_MFS
                            Case ICON_LESEREINHEIT_ZE0
                                itmDx.ImageIndex = ICON_LESEREINHEIT
                            Case ICON_STG_V10_ZE0
                                itmDx.ImageIndex = ICON_STG_V10
                            Case ICON_STG_OEM_ZE0
                                itmDx.ImageIndex = ICON_STG_OEM
                                If CStr(itmDx.Tag) = "---" Then
                                    cmdSBitsZuo.Enabled = False
                                End If
                            Case ICON_STG_BUT_ZE0
                                itmDx.ImageIndex = ICON_STG_BUT
                            Case ICON_PTG_RDR_ZE0
                                itmDx.ImageIndex = ICON_PTG_RDR
                            Case ICON_STG_ACM_ZE0
                                itmDx.ImageIndex = ICON_STG_ACM
                            Case ICON_PELSAZO_ZE0
                                itmDx.ImageIndex = ICON_PELSAZO
                            Case ICON_ZYL_ELS_47_ZE0
                                itmDx.ImageIndex = ICON_ZYL_ELS_47
                                If CStr(itmDx.Tag) = "---" Then
                                    cmdABZuo.Enabled = False
                                End If
                            Case ICON_ZYL_PRO_ZE0
                                itmDx.ImageIndex = ICON_ZYL_PRO
                                If CStr(itmDx.Tag) = "---" Then
                                    cmdABZuo.Enabled = False
                                End If
                            Case 70
                                itmDx.ImageIndex = 69
                            Case ICON_GUARD_28_ZE0
                                itmDx.ImageIndex = ICON_GUARD_28
                        End Select
                        lvRechte.xSubItems(Kx, 3) = itmZz.SubItems(1).Text
                    End If
                End If
            End If
		Else
            ' Same rules for each selected row, with itmDx and Kx reassigned on each pass.
            With lvRechte
                For i = 0 To .SelectCount - 1
                    itmDx = .SelectedItems(i)
                    Kx = itmDx.Index
                    NewObj = valI(itmDx.SubItems(1).Text, False)
                    If itmDx.SubItems(3).Text <> itmZz.SubItems(1).Text Then
                        If NewZeitzone = 0 Then
                            If Check_Zeitzone0_Ok(NewObj, StammNr, ErrCode) = True Then
                                Select Case itmDx.ImageIndex
                                    Case ICON_KNAUFZYL
                                        itmDx.ImageIndex = ICON_KNAUFZYL_ZE0
                                    Case ICON_STG_MFS
                                        itmDx.ImageIndex = ICON_STG_MFS_ZE0
                                    Case ICON_LESEREINHEIT
                                        itmDx.ImageIndex = ICON_LESEREINHEIT_ZE0
                                    Case ICON_STG_V10
                                        itmDx.ImageIndex = ICON_STG_V10_ZE0
                                    Case ICON_STG_OEM
                                        itmDx.ImageIndex = ICON_STG_OEM_ZE0
                                        cmdSBitsZuo.Enabled = False
                                    Case ICON_STG_BUT
                                        itmDx.ImageIndex = ICON_STG_BUT_ZE0
                                    Case ICON_PTG_RDR
                                        itmDx.ImageIndex = ICON_PTG_RDR_ZE0
                                    Case ICON_STG_ACM
                                        itmDx.ImageIndex = ICON_STG_ACM_ZE0
                                    Case ICON_PELSAZO
                                        itmDx.ImageIndex = ICON_PELSAZO_ZE0
                                    Case ICON_ZYL_ELS_47
                                        itmDx.ImageIndex = ICON_ZYL_ELS_47_ZE0
                                        cmdABZuo.Enabled = False
                                    Case ICON_ZYL_PRO
                                        itmDx.ImageIndex = ICON_ZYL_PRO_ZE0
                                        cmdABZuo.Enabled = False
                                    Case 69
                                        itmDx.ImageIndex = 70
                                    Case ICON_GUARD_28
                                        itmDx.ImageIndex = ICON_GUARD_28_ZE0
                                    Case Else
                                        itmDx.ImageIndex = ICON_NEW_ZE0
                                End Select
                                lvRechte.xSubItems(Kx, 3) = itmZz.SubItems(1).Text
                            End If
                        Else
                            ' ErrCode is cleared before each row's check, so a flag left by an
                            ' earlier row does not carry over.
                            ErrCode = False
                            If CStr(itmDx.Tag) <> "---" Then
                                PasteOk = True
                            Else
                                PasteOk = Check_MaxTransponder(NewObj, StammNr, ErrCode)
                            End If
                            If PasteOk = True Then
                                Select Case itmDx.ImageIndex
                                    Case ICON_KNAUFZYL_ZE0
                                        itmDx.ImageIndex = ICON_KNAUFZYL
                                    Case ICON_STG_MFS_ZE0
                                        itmDx.ImageIndex = ICON_STG_MFS
                                    Case ICON_LESEREINHEIT_ZE0
                                        itmDx.ImageIndex = ICON_LESEREINHEIT
                                    Case ICON_STG_V10_ZE0
                                        itmDx.ImageIndex = ICON_STG_V10
                                    Case ICON_STG_OEM_ZE0
                                        itmDx.ImageIndex = ICON_STG_OEM
                                        If CStr(itmDx.Tag) = "---" Then
                                            cmdSBitsZuo.Enabled = False
                                        End If
                                    Case ICON_STG_BUT_ZE0
                                        itmDx.ImageIndex = ICON_STG_BUT
                                    Case ICON_PTG_RDR_ZE0
                                        itmDx.ImageIndex = ICON_PTG_RDR
                                    Case ICON_STG_ACM_ZE0
                                        itmDx.ImageIndex = ICON_STG_ACM
                                    Case ICON_PELSAZO_ZE0
                                        itmDx.ImageIndex = ICON_PELSAZO
                                    Case ICON_ZYL_ELS_47_ZE0
                                        itmDx.ImageIndex = ICON_ZYL_ELS_47
                                        If CStr(itmDx.Tag) = "---" Then
                                            cmdABZuo.Enabled = False
                                        End If
                                    Case ICON_ZYL_PRO_ZE0
                                        itmDx.ImageIndex = ICON_ZYL_PRO
                                        If CStr(itmDx.Tag) = "---" Then
                                            cmdABZuo.Enabled = False
                                        End If
                                    Case 70
                                        itmDx.ImageIndex = 69
                                    Case ICON_GUARD_28_ZE0
                                        itmDx.ImageIndex = ICON_GUARD_28
                                End Select
                                lvRechte.xSubItems(Kx, 3) = itmZz.SubItems(1).Text
                            End If
                        End If
                    End If
                Next i
            End With
		End If
        ' With SetToFFEnabled, ZutrittsRechteCount is rebuilt from zero by counting every row
        ' whose column 3 is not "---", so it matches the list after the change. Example: rows
        ' showing "2", "---" and "0" give a count of 2.
        If SetToFFEnabled = True Then
            ZutrittsRechteCount = 0
            With lvRechte
                For i = 0 To .Count - 1
                    If .ListItems(i).SubItems(3).Text <> "---" Then
                        ZutrittsRechteCount = ZutrittsRechteCount + 1
                    End If
                Next i
            End With
        End If
		' During a paste the pointer is left as it is.
		If ExecutingPaste = False Then
            MousePointer = 0
		End If
	End Sub
	
	Private Sub cmdZzoneZuo_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdZzoneZuo.KeyDown
		' Keys without modifiers pressed while this button has focus are forwarded to
		' lvRechte_KeyDownX with a shift state of 0, so the list's key handling still works from
		' the button; any Shift, Ctrl or Alt combination is dropped.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then
			Exit Sub
		End If
		Dim KeyCode As Integer = eventArgs.KeyCode
		lvRechte_KeyDownX(KeyCode, 0)
	End Sub
	
    ''' <summary>
    ''' Adjusts the form when the record's transponder type is "F2". It hides most labels, edit
    ''' boxes, check boxes and buttons, disables copy and paste, and removes tab pages 1 to 3. For
    ''' any other type nothing changes, and nothing here shows hidden controls again.
    ''' </summary>
    Private Sub DisableNotMasterCardItems()
        Dim ItemValue As String
        Dim Adphi As String
        Dim Nophi As String
        Dim Err_Renamed As Boolean
        ' The value "? " makes the type be read from the record in quadalin.Stamms, so the current
        ' type is used even before the field is filled.
        If stamm.TransponderTyp.Value = "? " Then
            ItemValue = "TransponderTyp"
            Nophi = "where StammNr=" & stamm.StammNr
            Adphi = Get_Field("quadalin.Stamms", ItemValue, Nophi, Err_Renamed, False)
        Else
            Adphi = stamm.TransponderTyp.Value
        End If
        If Adphi = "F2" Then
            lblEdit(0).Visible = False
            lblEdit(1).Text = LG(120)

            lblEdit(2).Visible = False
            lblEdit(3).Visible = False
            lblEdit(4).Visible = False
            lblEdit(17).Visible = False
            lblEdit(16).Visible = False
            lblEdit(6).Visible = False
            lblEdit(7).Visible = False
            lblEdit(8).Visible = False

            txtEdit(0).Visible = False
            ' txtEdit(1) stays visible and is widened to 268 while the boxes around it are hidden.
            txtEdit(1).Width = 268

            txtEdit(2).Visible = False
            txtEdit(3).Visible = False
            txtEdit(4).Visible = False
            txtEdit(5).Visible = False
            txtEdit(8).Visible = False
            txtEdit(9).Visible = False
            txtEdit(10).Visible = False
            txtEdit(11).Visible = False

            cbDADZ.Visible = False
            chkZEBuc.Visible = False
            chkGesperrt.Visible = False
            chkExtensionParticipation.Visible = False

            cmdBadge.Visible = False
            cmdForm01.Visible = False
            cmdAbt.Visible = False
            cmdFkt.Visible = False
            llMaxGU.Visible = False

            cmdCopy.Enabled = False
            cmdPaste.Enabled = False
            chkSetToFF.Visible = False

            ' Each TabStammTabVisible flag is checked before its page is removed and cleared
            ' after, so a second call removes no page twice and the flags keep matching the tab
            ' control.
            If TabStammTabVisible(3) = True Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                TabStammTabVisible(3) = False
            End If
            If TabStammTabVisible(2) = True Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage2)
                TabStammTabVisible(2) = False
            End If
            If TabStammTabVisible(1) = True Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage1)
                TabStammTabVisible(1) = False
            End If
            ' Turning StammHistoryOk off and swapping LG(721) for LG(523) in the action caption
            ' mark the reduced mode for the rest of the form.
            StammHistoryOk = False
            lblAction.Text = Replace(lblAction.Text, LG(721), LG(523))
        End If
    End Sub

    ''' <summary>
    ''' Handles function keys pressed without Shift, Ctrl or Alt. F1 opens help for this form's
    ''' HelpContextID. F7 and F8 act only while cmdFkt or cmdAbt is enabled, so a key cannot get
    ''' round a disabled button, while F9 has no such gate. The key is stored in Form_Keycode and
    ''' Timer2 is started with a 10 ms interval, so the action runs from the timer after this key
    ''' event has returned.
    ''' </summary>
    Private Sub stammF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode

        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then
            Exit Sub
        End If
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(Me.HelpContextID)
            Case System.Windows.Forms.Keys.F7
                If cmdFkt.Enabled = False Then
                    Exit Sub
                End If
                Form_Keycode = System.Windows.Forms.Keys.F7
                Timer2.Interval = 10
                Timer2.Enabled = True
            Case System.Windows.Forms.Keys.F8
                If cmdAbt.Enabled = False Then
                    Exit Sub
                End If
                Form_Keycode = System.Windows.Forms.Keys.F8
                Timer2.Interval = 10
                Timer2.Enabled = True
            Case System.Windows.Forms.Keys.F9
                Form_Keycode = System.Windows.Forms.Keys.F9
                Timer2.Interval = 10
                Timer2.Enabled = True
        End Select
    End Sub
End Class
