' Shows a dialog listing time zones, with column headers copied from the list view on stammF and
' rows built from the entries Get_Zeitzonen_cb puts into a combo box. UnloadMode records why the
' form is closing. OK and Esc set it together with Tag and DialogResult, and any other close while
' the user is in control counts as cancel. FormLoaded makes Load run only once until Disposed
' clears it.
Option Strict Off
Option Explicit On

Friend Class gruppezuoF
    Inherits System.Windows.Forms.Form

	Private f1 As findlvF

	Private UnloadMode As CONSTS.UnloadModeEnum = UnloadModeEnum.ulUser
	Private FormLoaded As Boolean

	Public Sub Unload()
		If FormLoaded Then
			UnloadNewFindLvF(f1)
			pic(2).Image = Nothing
			pic(1).Image = Nothing
			pic(0).Image = Nothing
			' Setting a mode other than ulUser before Close stops FormClosing from overwriting Tag
			' with "cancel".
			UnloadMode = CONSTS.UnloadModeEnum.ulUnload
			Me.Close()
		End If
	End Sub

	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub

	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Me.Tag = "ok"
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		DialogResult = Windows.Forms.DialogResult.OK
	End Sub

	Private Sub gruppezuoF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1 '112
                    els5F.ShowHelpContextID(0)
            End Select
        End If
	End Sub

	Private Sub gruppezuoF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
		' Load set ulLoading, and this resets it so FormClosing can spot a close the user started.
		UnloadMode = UnloadModeEnum.ulUser
	End Sub

	Private Sub gruppezuoF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim i As Integer
		Dim bm As System.Drawing.Bitmap
		Dim icoX As System.Drawing.Icon
		Dim li As ListViewItem
		Dim lvi As ListView.ListViewItemCollection
		Dim zlist As cyvilor.ctrl_lv

		li = Nothing
		' A second Load on the same instance would add the headers and rows again.
		If FormLoaded = True Then Exit Sub
		FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading '*** Form wird geladen
		Me.CenterToParent()
		Me.Text = ELS5_INFO & LG(1088) & "..."

		bm = els5F.imgSmallIcons.Images(ICON_GRUPPE) 'gruppe
		' Icon-Handle holen
		icoX = IconOfBitmap(bm)
		Me.Icon = icoX
		pic(1).Image = els5F.imgLargeIcons.Images(2)
		pic(2).Image = els5F.imgLargeIcons.Images(18)
		For i = 0 To 2
			lblInfo(i).Text = ""
		Next i

		lvZeitzonen.SmallIcons = els5F.imgSmallIcons
		zlist = stammF.lvZzone
		For i = 0 To zlist.ColumnHeaders.Count - 1
			lvZeitzonen.ColumnHeaders.Add(zlist.ColumnHeaders(i).Text, zlist.ColumnHeaders(i).Width, zlist.ColumnHeaders(i).TextAlign)
		Next i
		lvZeitzonen.ColumnHeaders(0).Width = 181 ' da kleine Icons !!!!!!
		zlist = Nothing

		Get_Zeitzonen_cb(-2, cbZzone)
		lvi = lvZeitzonen.ListItems
		If cbZzone.ListCount > 0 Then
			For i = 0 To cbZzone.ListCount - 1
				' Row text is the combo entry from its sixth character on, with small icon 2, and
				' the entry's ItemData is kept as a sub-item and as Tag.
				li = lvi.Add(Mid(cbZzone.List(i), 6), 2)
				li.SubItems.Add(CStr(cbZzone.ItemData(i)))
				li.Tag = li.SubItems(1).Text
			Next
			' li is the last row added, so the last entry starts selected; the ListCount check
			' keeps li from being Nothing here.
			li.Selected = True
			li.EnsureVisible()
			li = Nothing
		End If
		lvi = Nothing
		cmdOk.Text = LG(9)
		cmdEsc.Text = LG(10)
	End Sub

	Private Sub gruppezuoF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Reached when neither button nor Unload set the mode, for example when the window is
        ' closed from the title bar.
        If UnloadMode = UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
            UnloadMode = UnloadModeEnum.ulCancel
		End If

	End Sub

	Private Sub gruppezuoF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False 'nur wenn verdeckt, oder in Sub_Main
	End Sub

    Private Sub lvZeitzonen_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
        Find_lv(Me, f1, lvZeitzonen, FindNext)
        findlvF_loaded = True
    End Sub

End Class
