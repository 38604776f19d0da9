' Event handlers for a form that edits one user account and its access rights. Load fills every
' caption from the LG text table, removes or hides tabs, toolstrips and check boxes according to
' global feature flags, and tags the ten access toolstrips and the device/other check boxes. Every
' access-button click goes through tbX_ButtonClick, which keeps the leftmost "no access" button
' consistent with the other buttons on the same strip. userF_loaded guards Load and is cleared
' again in Disposed. MousePointer serves as a busy flag that blocks closing and button clicks.
' Closing by the user starts UnloadTimer, whose first tick calls Unload.
Option Strict Off
Option Explicit On

Partial Friend Class userF
    Inherits System.Windows.Forms.Form
#Region "Vom Windows Form Designer generierter Code"
#End Region
    ''' <summary>
    ''' Setup runs once per instance: userF_loaded is set here and only cleared in userF_Disposed,
    ''' so a repeated Load on the same form does nothing. UnloadMode starts as ulLoading, and
    ''' userF_FormClosing only starts the unload timer when it is ulUser.
    ''' </summary>
    Private Sub userF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim TooL As ToolStrip
        If userF_loaded Then Exit Sub 'Form already loaded
        userF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        CenterToParent()
        CHECK_INPUT = LG(405) '"Eingabe prüfen!"
        Me.Text = ELS5_INFO & LG(406) '"Benutzer"
        Frame1.Text = "" '"Bearbeitungsaktion"
        Frame2.Text = "" '"Benutzerdaten"
        lblAction.Text = "" '"neu"
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
        lblLastChanged.Text = "" ' "xx.xx.xxxx xx:xx:xx"
        lblEdit(0).Text = LG(407) & " :" '"Login"
        lblEdit(1).Text = LG(408) & " :" '"Passwort"
        lblEdit(2).Text = LG(409) & " :" '"wiederholen"
        lblEdit(3).Text = LG(4) & " :" '"Name"
        lblEdit(4).Text = LG(410) & " :" '"Bereich"
        lblEdit(5).Text = LG(411) & " :" '"Stamm-Verweis"
        Dim iX As Short
        ' Only fields 0 to 4 are cleared here, and the password field (index 1) is capped at 20
        ' characters.
        For iX = 0 To 4
            txtEdit.Item(iX).Text = ""
        Next iX
        txtEdit.Item(1).MaxLength = 20
        If V10_VERSION And (Not XXX_TRANSPONDER) Then
            TabX.TabPages.Item(0).Text = RemoveShortCut(LG(34)) '"Optionale Gerätezugriffe"
        Else
            TabX.TabPages.Item(0).Text = RemoveShortCut(LG(412)) '"Gerätezugriffe"
        End If
        TabX.TabPages.Item(1).Text = RemoveShortCut(LG(43)) '"Netz/geöffnet"
        TabX.TabPages.Item(2).Text = RemoveShortCut(LG(49)) '"Zeit"
        TabX.TabPages.Item(3).Text = RemoveShortCut(LG(51)) '"Stammdaten"
        ' Both tab pages are captioned and flagged first and only then removed if not wanted. The
        ' client list is filled only when that tab is kept.
        TabX.TabPages.Item(3).Visible = KOMGEH
        TabX.TabPages.Item(4).Text = RemoveShortCut(LG(232)) '"\Mandanten"
        TabX.TabPages.Item(4).Visible = ShowMandant
        If ShowMandant Then
            Call MANDANT1.Get_Mandanten_cb(-1, 0, cbMandant)
            Call Get_Mandanten_lv()
        End If
        ' Index 4 is removed before index 3 so that RemoveAt(3) still hits the master-data page;
        ' removing 3 first would shift the client page down to index 3.
        If Not ShowMandant Then TabX.TabPages.RemoveAt(4)
        If Not KOMGEH Then TabX.TabPages.RemoveAt(3)
        Dim ST As Boolean
        ' The check-box captions are copied from the main form's menu items with the shortcut
        ' marker stripped, so they read the same as the menu.
        With els5F
            chkDevice.Item(0).Text = RemoveShortCut(.mDomCom_WriteData.Text)
            chkDevice.Item(1).Text = RemoveShortCut(.mDomCom_ReadEvents.Text)
            chkDevice.Item(2).Text = RemoveShortCut(.mDomCom_History.Text)
            chkDevice.Item(3).Text = RemoveShortCut(.mDomCom_ReadCards.Text)
            chkDevice.Item(4).Text = RemoveShortCut(.mDomCom_ShowCards.Text)
            chkDevice.Item(5).Text = RemoveShortCut(.mDomCom_SetPort.Text)
            chkDevice.Item(6).Text = LG(234) '"Gerätezeit stellen"
            chkOther.Item(0).Text = RemoveShortCut(.mJournal_Anzeigen.Text)
            chkOther.Item(1).Text = RemoveShortCut(.mZeitausw_Anzeigen.Text)
        End With
        xtable = "quadalin.Users"
        xview = "quadalin.VUsers"
        cmdSetAll.Text = LG(413) '"Alle"
        cmdOk.Text = LG(97) '"&Ok"
        cmdEsc.Text = LG(10) '"&Esc"
        lb0.Text = LG(334) & " :" '"Mandanten"
        Dim ff As String = "# | #"
        If XXX_GRUPPEN Then
            lb1.Text = Using2S(ff, LG(67), LG(901)) & " :" '"Abteilungen oder Gruppen"
        Else
            lb1.Text = Using2S(ff, LG(1042), LG(67)) & " :" '"Mandanten-Abteilungen"
        End If
        lb2.Text = LG(425) & " :" '"Melden / Bearbeiten"
        lb3.Text = LG(335) & " :" '"Feiertage"
        lb4.Text = LG(460) & " :" '"Eigene Geräte / PT-Terminals"
        lb5.Text = xFeld(0, 4) & " :"
        lb6.Text = xFeld(1, 4) & " :"
        lb7.Text = xFeld(2, 4) & " :"
        lb8.Text = xFeld(3, 4) & " :"
        lb9.Text = xFeld(4, 4) & " :"
        Dim iY As Short
        ' Each pass binds TooL to one of the ten toolstrips tb0..tb9 and tags it 1 to 5 or 10 to
        ' 14. Strips 5 to 9 follow the visibility of the matching entry of els5F.mStamm_Typen (0
        ' to 4). Under V10_VERSION without XXX_TRANSPONDER, strips 5 to 9 and their labels are
        ' hidden whatever ST says.
        For iY = 0 To 9
            Select Case iY
                Case 0
                    TooL = tb0
                    TooL.Tag = CStr(1)
                Case 1
                    TooL = tb1
                    TooL.Tag = CStr(2)
                Case 2
                    TooL = tb2
                    TooL.Tag = CStr(3)
                Case 3
                    TooL = tb3
                    TooL.Tag = CStr(4)
                    If Not XXX_FEIERTAGE Then lb3.Visible = False : TooL.Visible = False
                Case 4
                    TooL = tb4
                    TooL.Tag = CStr(5)
                    If Not (XXX_ELS_DEVICES Or XXX_PTG_DEVICES) Then lb4.Visible = False : TooL.Visible = False
                Case 5
                    TooL = tb5
                    TooL.Tag = CStr(10)
                    With els5F
                        ST = .mStamm_TypenX_Visible(.mStamm_Typen(0))
                    End With
                    TooL.Visible = ST
                    lb5.Visible = ST
                    If V10_VERSION And (Not XXX_TRANSPONDER) Then lb5.Visible = False : TooL.Visible = False
                Case 6
                    TooL = tb6
                    TooL.Tag = CStr(11)
                    With els5F
                        ST = .mStamm_TypenX_Visible(.mStamm_Typen(1))
                    End With
                    TooL.Visible = ST
                    lb6.Visible = ST
                    If V10_VERSION And (Not XXX_TRANSPONDER) Then lb6.Visible = False : TooL.Visible = False
                Case 7
                    TooL = tb7
                    TooL.Tag = CStr(12)
                    With els5F
                        ST = .mStamm_TypenX_Visible(.mStamm_Typen(2))
                    End With
                    TooL.Visible = ST
                    lb7.Visible = ST
                    If V10_VERSION And (Not XXX_TRANSPONDER) Then lb7.Visible = False : TooL.Visible = False
                Case 8
                    TooL = tb8
                    TooL.Tag = CStr(13)
                    With els5F
                        ST = .mStamm_TypenX_Visible(.mStamm_Typen(3))
                    End With
                    TooL.Visible = ST
                    lb8.Visible = ST
                    If V10_VERSION And (Not XXX_TRANSPONDER) Then lb8.Visible = False : TooL.Visible = False
                Case 9
                    TooL = tb9
                    TooL.Tag = CStr(14)
                    With els5F
                        ST = .mStamm_TypenX_Visible(.mStamm_Typen(4))
                    End With
                    TooL.Visible = ST
                    lb9.Visible = ST
                    If V10_VERSION And (Not XXX_TRANSPONDER) Then lb9.Visible = False : TooL.Visible = False
            End Select
            ' Items 0, 2, 3 and 4 are reset to image 0 with localized tooltips; item 1 is left
            ' untouched. tbX_ButtonClick addresses the same indexes 0, 2, 3 and 4 through
            ' GetCurrentParent.
            With TooL.Items
                .Item(0).ImageIndex = 0 'X-Schaltsymbol ganz links
                .Item(2).ImageIndex = 0 '\GEÖFFNET
                .Item(3).ImageIndex = 0 '\STRUKTUR
                .Item(4).ImageIndex = 0 '\STAMMRECORDS
                .Item(0).ToolTipText = TTText(LG(414)) '"Kein Zugriff"
                .Item(2).ToolTipText = TTText(LG(415)) '"Nur lesen"
                .Item(3).ToolTipText = TTText(Format2(LG(416), LG(679))) '"\STRUKTUR"
                .Item(4).ToolTipText = TTText(LG(417)) '"\Stammdaten"
            End With
        Next iY
        ' The device check boxes get tags 20 to 26 and the other check boxes 30 and 31, so their
        ' numbers stay apart from the toolstrip tags 1 to 14.
        chkDevice(0).Tag = CStr(20)
        chkDevice(1).Tag = CStr(21)
        chkDevice(2).Tag = CStr(22)
        chkDevice(3).Tag = CStr(23)
        chkDevice(4).Tag = CStr(24)
        chkDevice(5).Tag = CStr(25)
        chkDevice(6).Tag = CStr(26)
        If V10_VERSION Then chkDevice(3).Visible = False
        chkOther(0).Tag = CStr(30)
        chkOther(1).Tag = CStr(31)
        llEnforcePwd.Text = LG(1563) & " ..."
        llEnforcePwd.Visible = False
        ' When a password change is forced, the repeat field is disabled and both "set all" and
        ' the whole rights tab control are hidden.
        If _PasswordChangeRequired = True Then
            Me.txtEdit.Item(2).Enabled = False
            Me.cmdSetAll.Visible = False
            Me.TabX.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' While MousePointer is non-zero the form counts as busy: closing is refused with a beep and
    ''' Cancel. Otherwise ReleaseForm runs first, and the delayed Unload is scheduled only for a
    ''' user-initiated close.
    ''' </summary>
    Private Sub userF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MousePointer <> 0 Then BeepZ() : eventArgs.Cancel = True : Exit Sub
        ReleaseForm()
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then StartUnloadTimer()
    End Sub
    Private Sub userF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        userF_loaded = False
    End Sub
    ''' <summary>
    ''' Switches on the clicked button's own Tag ("1" to "4"), not on the toolstrip Tag set in Load;
    ''' any other tag only beeps. Checked is read as the state the button has after the click.
    ''' Checking button 2, 3 or 4 also checks button 0 and gives it image 1, while the clicked
    ''' button shows image iCase. Unchecking button 0 (tag "1") clears buttons 2, 3 and 4 and resets
    ''' their images to 0. Example: checking the button tagged "3" leaves item 0 checked with image
    ''' 1 and the clicked button with image 3.
    ''' </summary>
    Private Sub tbX_ButtonClick(ByVal xButton As System.Windows.Forms.ToolStripButton)
        ' MousePointer 11 is the hourglass state set while work is in progress, so clicks made
        ' then are ignored.
        If MousePointer = 11 Then BeepZ() : Exit Sub
        Dim iCase As Integer
        Select Case CStr(xButton.Tag)
            Case "1"
                iCase = 1
            Case "2"
                iCase = 2
            Case "3"
                iCase = 3
            Case "4"
                iCase = 4
            Case Else
                BeepZ()
                Exit Sub
        End Select

        Dim xButton1 As ToolStripButton
        xButton1 = CType(xButton.GetCurrentParent.Items(0), System.Windows.Forms.ToolStripButton)

        Select Case iCase
            Case 2, 3, 4
                If xButton.Checked Then
                    Dim xBX = CType(xButton.GetCurrentParent.Items(0), System.Windows.Forms.ToolStripButton)
                    xBX.Checked = True
                    xBX.ImageIndex = 1
                    xButton.ImageIndex = iCase
                Else
                    xButton.ImageIndex = 0
                End If
        End Select
        ' This second block sets the final image for every case. An unchecked button always shows
        ' image 0, and a checked button shows image iCase, which for button 0 is 1, matching what
        ' the first block gives it.
        If xButton.Checked = False Then
            xButton.ImageIndex = 0
            If iCase = 1 Then
                Dim xBX = CType(xButton.GetCurrentParent.Items(2), System.Windows.Forms.ToolStripButton)
                xBX.Checked = False
                xBX.ImageIndex = 0
                xBX = CType(xButton.GetCurrentParent.Items(3), System.Windows.Forms.ToolStripButton)
                xBX.Checked = False
                xBX.ImageIndex = 0
                xBX = CType(xButton.GetCurrentParent.Items(4), System.Windows.Forms.ToolStripButton)
                xBX.Checked = False
                xBX.ImageIndex = 0
            End If
        Else
            xButton.ImageIndex = iCase
        End If
    End Sub
    ''' <summary>
    ''' The ten strip handlers differ only in which buttons they subscribe to; each forwards the
    ''' sender to tbX_ButtonClick. This one also handles ToolStripButton1.
    ''' </summary>
    Private Sub tb0_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb0_Button1.Click, tsb0_Button2.Click, tsb0_Button3.Click, tsb0_Button4.Click, ToolStripButton1.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb1_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb1_Button1.Click, tsb1_Button2.Click, tsb1_Button3.Click, tsb1_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb2_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb2_Button1.Click, tsb2_Button2.Click, tsb2_Button3.Click, tsb2_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb3_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb3_Button1.Click, tsb3_Button2.Click, tsb3_Button3.Click, tsb3_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb4_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb4_Button1.Click, tsb4_Button2.Click, tsb4_Button3.Click, tsb4_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb5_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb5_Button1.Click, tsb5_Button2.Click, tsb5_Button3.Click, tsb5_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb6_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb6_Button1.Click, tsb6_Button2.Click, tsb6_Button3.Click, tsb6_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb7_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb7_Button1.Click, tsb7_Button2.Click, tsb7_Button3.Click, tsb7_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb8_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb8_Button1.Click, tsb8_Button2.Click, tsb8_Button3.Click, tsb8_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    Private Sub tb9_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsb9_Button1.Click, tsb9_Button2.Click, tsb9_Button3.Click, tsb9_Button4.Click
        Dim xButton As ToolStripButton = CType(sender, System.Windows.Forms.ToolStripButton)
        Call tbX_ButtonClick(xButton)
    End Sub
    ''' <summary>
    ''' The login field (index 0) never keeps focus. Entering it moves focus to the first enabled
    ''' field among 1, 2 and 3, or to cmdEsc if none is enabled.
    ''' </summary>
    Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
        Dim Index As Short = txtEdit.GetIndex(CType(eventSender, System.Windows.Forms.TextBox))
        If Index = 0 Then
            If txtEdit.Item(1).Enabled Then
                xSetFocus(_txtEdit_1, False)
            Else
                If Me.txtEdit.Item(2).Enabled Then
                    xSetFocus(_txtEdit_2, False)
                Else
                    If Me.txtEdit.Item(3).Enabled Then
                        xSetFocus(_txtEdit_3, False)
                    Else
                        xSetFocus(Me.cmdEsc, False)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Filters keys only for fields 1, 3 and 4; field 2 and the login field are not filtered. The
    ''' char is upper-cased only for the comparison, and KeyChar itself is unchanged, so typed case
    ''' is kept. Backspace always passes. A space is refused only in the password field on MSSQL.
    ''' Digits, A to Z, "-", Ä, Ö, Ü and ß pass, and anything else beeps and is swallowed. Example:
    ''' "a" passes as "A" would, while "." is rejected.
    ''' </summary>
    Private Sub txtEdit_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtEdit.KeyPress
        Dim Index As Short = txtEdit.GetIndex(CType(eventSender, System.Windows.Forms.TextBox))
        Select Case Index
            Case 1, 3, 4
                Dim KeyAscii As String = CStr(UCase(eventArgs.KeyChar))
                If KeyAscii <> vbBack Then
                    If KeyAscii = " " Then 'keine Leerstellen
                        If Index = 1 AndAlso USE_MSSQL Then
                            BeepZ()
                            eventArgs.Handled = True : Exit Sub
                        End If
                    ElseIf KeyAscii >= "0" AndAlso KeyAscii <= "9" Then
                    ElseIf KeyAscii >= "A" AndAlso KeyAscii <= "Z" Then
                    ElseIf KeyAscii = "-" OrElse KeyAscii = "Ä" OrElse KeyAscii = "Ö" OrElse KeyAscii = "Ü" OrElse KeyAscii = "ß" Then
                    Else
                        Beep()
                        eventArgs.Handled = True : Exit Sub
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Ignored while cbMandantClickOk is False or the list is still dropped down. With exactly two
    ''' combo entries it just checks the first list item. Index 0 checks every list item and focuses
    ''' item 0. Otherwise it checks exactly the items whose Tag equals the chosen index and focuses
    ''' the first of them. Example: ListIndex 3 checks only items tagged 3.
    ''' </summary>
    Private Sub cbMandant_ClickX() Handles cbMandant.ClickX
        If cbMandantClickOk = False OrElse cbMandant.DroppedDown Then Exit Sub
        If cbMandant.ListCount = 2 Then Me.lvMndtZuo.Items.Item(0).Checked = True : Exit Sub
        Dim Index As Integer = cbMandant.ListIndex
        Dim TopIndex As Integer
        Dim xFocus As Integer = -1
        If Index = 0 Then
            For TopIndex = 0 To lvMndtZuo.Count - 1 : lvMndtZuo.Items(TopIndex).Checked = True : Next TopIndex : xFocus = 0
        Else
            For TopIndex = 0 To lvMndtZuo.Count - 1
                lvMndtZuo.Items(TopIndex).Checked = (CInt(lvMndtZuo.Items(TopIndex).Tag) = Index)
                If xFocus = -1 AndAlso lvMndtZuo.Items(TopIndex).Checked Then xFocus = TopIndex
            Next TopIndex
        End If
        ' The combo stays visible only when IDE_ACTIVE. DoEvents lets that layout change be
        ' processed before the list is scrolled and focused.
        cbMandant.Visible = IDE_ACTIVE : cbMandant.Left = 280 : DoEvents(False)
        If xFocus >= 0 Then
            Call CenterListItemIndex(lvMndtZuo, xFocus, False)
            ' The focused item is also selected only for a specific client (Index > 0), not after
            ' "all" has been chosen.
            lvMndtZuo.Items(xFocus).Focused = True : lvMndtZuo.Items(xFocus).Selected = (Index > 0)
        End If
        xSetFocus(lvMndtZuo, True)
    End Sub

    Private Sub UnloadTimer_Tick(sender As Object, e As EventArgs) Handles UnloadTimer.Tick
        ' The timer disables itself before calling Unload, so Unload runs on one tick only.
        UnloadTimer.Enabled = False : Unload()
    End Sub

    ''' <summary>
    ''' The hourglass is shown while EnforcePwdF loads and through the 200 ms pause, then reset
    ''' before the modal dialog opens. The form is closed once ShowDialog returns.
    ''' </summary>
    Private Sub llEnforcePwd_LinkExecute()
        MousePointer = 11 ' vbHourglass
        Dim frmX As New EnforcePwdF
        frmX.LoadForm()
        pause(200)
        MousePointer = 0
        frmX.ShowDialog() : frmX.Close()
    End Sub

    Private Sub llEnforcePwd_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llEnforcePwd.LinkClicked
        llEnforcePwd_LinkExecute()
    End Sub
End Class
