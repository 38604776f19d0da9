Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

' The event handlers of stammF, joined to the methods the form already has.
Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    Private Sub stammF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Short
        stammF_loaded = True
        xtable = "quadalin.Stamms"
        xview = "quadalin.VStamms"
        For i = 0 To 4 : TabStammTabVisible(i) = True : Next
        cmdOk.Text = LG(97) : cmdEsc.Text = LG(10)
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
        cmdGrpZuo(0).Text = LG(534) : cmdGrpZuo(1).Text = LG(535) : cmdZzoneZuo.Text = LG(534)
        ' Name, number, GP_C4 as Get_Gruppen_Rechte_All fills them; device, zone, reader, zone
        ' number, device number as Get_Device_Rechte_All does; zone and number as gruppeF reads
        ' them from lvZzone.
        If ShowMandant AndAlso cbMandant.ListCount = 0 Then MANDANT1.Get_Mandanten_cb(-1, 0, cbMandant)
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        ' The zones to assign, as granteditF lists them: "---" (no right) first, then each zone.
        lvZzone.Clear(False)
        If Get_Zeitzonen_cb(-2, cbZzone) Then
            itmZz = lvZzone.ListItems.Add(LG(540), ICON_INAKTIV) : itmZz.SubItems.Add("---") : itmZz.Tag = "---"
            For i = 0 To cbZzone.ListCount - 1
                itmZz = lvZzone.ListItems.Add(Mid(cbZzone.List(i), 6), ICON_ZEITZONE)
                itmZz.SubItems.Add(CStr(cbZzone.ItemData(i))) : itmZz.Tag = itmZz.SubItems(1).Text
            Next
        End If
        If lvRechte.Columns.Count > 0 Then Exit Sub ' the columns once per instance
        For i = 0 To 1
            lvGroup(i).Columns.Add(LG(901), 180) : lvGroup(i).Columns.Add("Nr", 50) : lvGroup(i).Columns.Add("", 0)
            CType(lvGroup(i), cyvilor.ctrl_lv).SmallIcons = els5F.imgSmallIcons
        Next
        lvRechte.Columns.Add(LG(67), 180) : lvRechte.Columns.Add(LG(917), 120) : lvRechte.Columns.Add(LG(226), 60)
        lvRechte.Columns.Add("Nr", 40) : lvRechte.Columns.Add("", 0)
        lvRechte.SmallIcons = els5F.imgSmallIcons
        lvZzone.Columns.Add(LG(917), 180) : lvZzone.Columns.Add("Nr", 40)
        lvZzone.SmallIcons = els5F.imgSmallIcons
    End Sub

    Private Sub stammF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closed by the user: the Unload runs from the timer (els5F's pattern).
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then e.Cancel = True : StartUnloadTimer()
    End Sub

    Private Sub stammF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        stammF_loaded = False
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Unload()
    End Sub

    ' Started at the end of stammF_Shown: the picture is loaded after the form shows; without one
    ' the button to choose it shows (as Handle_PicUser leaves them).
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Get_PicData(StammNr)
        picUser.Visible = Valid_Picture : cmdPicUser.Visible = Not Valid_Picture
    End Sub

    ' Started by stammF_KeyDown with the function key in Form_Keycode.
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        Select Case Form_Keycode
            Case System.Windows.Forms.Keys.F7 : cmdFkt_Click(cmdFkt, New System.EventArgs())
            Case System.Windows.Forms.Keys.F8 : cmdAbt_Click(cmdAbt, New System.EventArgs())
            Case System.Windows.Forms.Keys.F9 : If cmdPicUser.Enabled Then Handle_PicUser()
        End Select
        Form_Keycode = 0
    End Sub

    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
    End Sub

    Private Sub TabStamm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TabStamm.KeyDown
        stammF_KeyDown(sender, e)
    End Sub

    ' A double click moves the group to the other list, as Insert/Del do.
    Private Sub _lvGroup_0_DblClick() Handles _lvGroup_0.DblClick
        If cmdGrpZuo(0).Enabled Then cmdGrpZuo_Click(cmdGrpZuo(0), New System.EventArgs())
    End Sub
    Private Sub _lvGroup_1_DblClick() Handles _lvGroup_1.DblClick
        If cmdGrpZuo(1).Enabled Then cmdGrpZuo_Click(cmdGrpZuo(1), New System.EventArgs())
    End Sub
    Private Sub _lvGroup_0_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGroup_0.xStartFind
        TVLV_FCT.Find_lv(Me, f1(0), _lvGroup_0, FindNext) : findlvF_loaded = True
    End Sub
    Private Sub _lvGroup_1_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGroup_1.xStartFind
        TVLV_FCT.Find_lv(Me, f1(1), _lvGroup_1, FindNext) : findlvF_loaded = True
    End Sub
    Private Sub lvGroup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvGroup.Enter
        If Activating Then Exit Sub
        TabStamm.SelectedTab = _TabStamm_TabPage1
    End Sub

    ' Rights and time zones: a double click assigns the time zone, as the button does.
    Private Sub lvRechte_DblClick() Handles lvRechte.DblClick, lvZzone.DblClick
        If cmdZzoneZuo.Enabled Then cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
    End Sub
    Private Sub lvRechte_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRechte.Enter, lvZzone.Enter
        If Activating Then Exit Sub
        TabStamm.SelectedTab = _TabStamm_TabPage2
    End Sub
    Private Sub lvZzone_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lvZzone.KeyDownX
        lvRechte_KeyDownX(KeyCode, Shift)
    End Sub
    Private Sub lvRechte_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvRechte.xStartFind
        TVLV_FCT.Find_lv(Me, f2, lvRechte, FindNext) : findlvF_loaded = True
    End Sub
    Private Sub lvZzone_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZzone.xStartFind
        TVLV_FCT.Find_lv(Me, f3, lvZzone, FindNext) : findlvF_loaded = True
    End Sub

    ' The picture: a left click loads or replaces it (Handle_PicUser), a right click opens its menu.
    Private Sub picUser_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUser.MouseDown
        picUserMouseRight = (e.Button = System.Windows.Forms.MouseButtons.Right)
        If picUserMouseRight Then cmsPicUser.Show(picUser, e.Location)
    End Sub
    Private Sub picUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picUser.Click, cmsPicUser_Edit.Click
        If sender Is picUser AndAlso picUserMouseRight Then Exit Sub
        Handle_PicUser()
    End Sub
    Private Sub cmsPicUser_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsPicUser_Delete.Click
        If USER1.ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + SelStammTypNr) <= 1 Then BeepZ() : Exit Sub
        ' "-": OK deletes the stored picture (Insert_PicUser).
        picUser.Image = Nothing : picUser.Tag = "-" : picUser.Visible = False : cmdPicUser.Visible = True : Valid_Picture = False
    End Sub

    ' The widest validity, as optionstammF offers it.
    Private Sub llMaxGU_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llMaxGU.LinkClicked
        If txtEdit(8).Text = "01.01.2000" AndAlso txtEdit(9).Text = "00:00" AndAlso txtEdit(10).Text = "31.12.2099" AndAlso txtEdit(11).Text = "23:50" Then
            MsgBox1(LG(1802), MsgBoxStyle.Information, "") : Exit Sub
        End If
        txtEdit(8).Text = "01.01.2000" : txtEdit(9).Text = "00:00" : txtEdit(10).Text = "31.12.2099" : txtEdit(11).Text = "23:50"
        Check_Gueltig(False)
    End Sub

    Private Sub lblEdit_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEdit.DoubleClick
        ' The validity labels put the focus on their fields.
        Dim Index As Short = lblEdit.GetIndex(CType(sender, System.Windows.Forms.Label))
        If Index >= 8 AndAlso Index <= 11 AndAlso txtEdit(Index).Enabled Then xSetFocus(txtEdit(Index), False)
    End Sub

    Private Sub txtBemerk_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBemerk.Enter
        txtEditIndex = BEME_TXT
    End Sub

    Private Sub txtEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Enter
        ' Field 0 (the number) and 7 (the key) only show: the focus moves on to the name.
        txtEditIndex = txtEdit.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        If (txtEditIndex = 0 Or txtEditIndex = TTNR_TXT) AndAlso txtEdit(NAME_TXT).Enabled Then xSetFocus(txtEdit(NAME_TXT), False)
    End Sub

    Private Sub txtEdit_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyUp
        Dim Index As Short = txtEdit.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        If Index >= GUVD_TXT AndAlso Index <= GUBZ_TXT AndAlso GueltigKeyUp Then Check_Gueltig(False)
    End Sub

    Private Sub txtEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.TextChanged
        If Activating Or Deactivating Then Exit Sub
        Dim Index As Short = txtEdit.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        If Index >= GUVD_TXT AndAlso Index <= GUBZ_TXT Then GueltigKeyUp = True : CheckGesperrtAndGueltig()
    End Sub

End Class
