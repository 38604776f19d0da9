''' <summary>
''' Dialog that grants or removes a time-zone right for every pairing of an item selected in another
''' form's list view with a device selected here. The caller passes the device count in Me.Tag and
''' the mode in cmdOk.Tag, and the Shown handler fills lvDevices from xdevice and lvZeitzonen from
''' the zone combo. On OK, cmdOk_lv2 reads each pair's stored ZeitzonenNr from
''' quadalin.Device_Rechte, inserts or deletes rows, then commits or rolls back the whole batch.
''' Results come back through tags: Me.Tag holds "ok" or "cancel", cmdOk.Tag the count of changed
''' rights and cmdEsc.Tag the count of skipped "FF" items. A nonzero MousePointer marks the form
''' busy and blocks Esc and closing.
''' </summary>
Friend Class granteditF
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Find form for lvDevices, handed to TVLV_FCT.Find_lv by its search handler and released in
    ''' Unload; f2 plays the same part for lvZeitzonen.
    ''' </summary>
    Dim f1 As findlvF
    Dim f2 As findlvF

    '##ModelId=3E584BBC034B
    '##ModelId=3E292F4F02B9
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing value for MousePointer; only 0 (idle), 11 (busy) and 13 are accepted, and the
    ''' handlers treat any nonzero value as busy.
    ''' </summary>
    Private FormMousePtr As Integer

    ''' <summary>
    ''' Set on the first Load and cleared on Disposed, so setup runs once per instance and Unload
    ''' does nothing on a form that was never loaded.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Closes the form from code. Clearing cmdOk.Tag keeps a stale mode or count from being read on
    ''' the next use, and setting UnloadMode to ulUnload before Close keeps FormClosing from writing
    ''' "cancel" into Me.Tag.
    ''' </summary>
    Public Sub Unload()
        If FormLoaded Then
            lvZeitzonen.Clear(True)
            lvDevices.Clear(True)

            UnloadNewFindLvF(f1)
            UnloadNewFindLvF(f2)
            Me.cmdOk.Tag = ""
            Me.UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
    End Sub

    '** property MousePointer
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal MousePtr As Integer)
            FormMousePtr = MousePtr
            ' Maps the pointer codes to cursors: 0 default, 11 wait, 13 app-starting; any other
            ' value raises run-time error 5 after the field has already been stored.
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

    '**
    ' * method		cmdOk_lv2
    ' * Beschreibung
    ' *
    ' * @param 	lv2 	ListView
    ' * @param 	KeyOffset Integer
    ' * @param 	RefreshStamm Boolean
    ' */
    '##ModelId=3E2C98470050
    Private Sub cmdOk_lv2(ByVal lv2 As cyvilor.ctrl_lv, ByVal KeyOffset As Integer, ByVal RefreshStamm As Boolean)
        ' Applies the chosen zone to each selected item of lv2 for each selected device, inside
        ' one transaction. KeyOffset is the position in the item name where the key number starts,
        ' and RefreshStamm redraws each changed item through Refresh_Stamm_lv12. Any failure jumps
        ' to exit_proc with b set, so nothing done earlier in the batch is committed.
        Dim i As Integer
        Dim j As Integer
        Dim lvi As System.Windows.Forms.ListViewItem
        Dim StammLeistung As Boolean()
        Dim d1 As String
        Dim d2 As String
        Dim w As String
        Dim w1 As String
        Dim Key As Integer
        Dim b As Boolean
        Dim b1 As Boolean
        Dim b2 As Boolean
        Dim insok As Boolean
        Dim deleok As Boolean
        Dim xok As Boolean
        Dim xinsok As Boolean
        Dim NewDeviceLeistung As String
        Dim RechteZaehler As Integer
        Dim DevNo As Integer
        Dim dc As Integer
        Dim StammNo As Integer
        Dim StammZaehler As Integer
        Dim ActSel As Integer
        Dim ActPerc As Integer
        Dim MaxSel As Integer
        Dim ZzoneNr As Integer

        ' Number of item-device pairs and the divisor for progress; it is used only inside the
        ' inner loop, where both counts are at least 1, so it is never zero there. Example: 4
        ' items and 3 devices give 12.
        MaxSel = lv2.SelectCount * Me.lvDevices.SelectCount

        ' The "---" row means no zone, which turns the run into deleting existing rights; any
        ' other row's tag holds its zone number from the combo's ItemData.
        If CStr(Me.lvZeitzonen.SelectedItem.Tag) = "---" Then
            ZzoneNr = 0
        Else
            ZzoneNr = valI(Me.lvZeitzonen.SelectedItem.Tag, False)
        End If

        d1 = "quadalin.Device_" & "Rechte"
        d2 = "ZeitzonenNr"
        ' One flag per selected device, indexed 1..n by dc with index 0 unused; MaxI keeps the
        ' upper bound at least 1. Each slot goes to Check_MaxTransponder for its device.
        ReDim StammLeistung(MaxI(1, Me.lvDevices.SelectCount))

        Me.lblInfo.Text = using1I("( # % )", ActPerc)
        Me.lblInfo.Refresh()

        For j = 0 To lv2.SelectCount - 1
            lvi = lv2.SelectedItems(j)
            ' Characters 3 and 4 of the item name choose the handling. "FF" with a zone chosen is
            ' not assigned and is only counted in StammNo, which is returned in cmdEsc.Tag.
            NewDeviceLeistung = Mid(lvi.Name, 3, 2)
            If NewDeviceLeistung = "FF" And ZzoneNr > 0 Then
                'transponder kann nur auf Bediener oder STamm Versionsnr>=2 
                'Versionsnr>=2 behandlung
                incrI(StammNo, 1)
            Else
                Dim KeyOff As Integer = 0

                ' For a Mifare transponder whose first "-" at or after position 3 sits at position
                ' 20, the key starts 6 characters later. Example: KeyOffset 6 reads Mid(name, 12)
                ' instead of Mid(name, 6).
                If IsMifareTransponder(NewDeviceLeistung) Then
                    If InStr(3, lvi.Name, "-") = 20 Then
                        KeyOff = 6
                    End If
                End If
                Key = valI(Mid(lvi.Name, KeyOffset + KeyOff), False) 'StammNr oder DiverseNr
                dc = 0
                For i = 0 To Me.lvDevices.SelectCount - 1
                    Dim Lvid As System.Windows.Forms.ListViewItem = Me.lvDevices.SelectedItems(i)
                    incrI(dc, 1)
                    ' The device row tag is its index into xdevice, set in the Shown handler.
                    DevNo = valI(Lvid.Tag, False)
                    xinsok = False
                    w = "where StammNr=" & Key _
                                & " and DeviceNr=" & xdevice(DevNo).DeviceNr
                    ' Reads the pair's stored ZeitzonenNr, and the code treats an empty result as
                    ' no right yet; b reports a failed read and aborts the batch.
                    w1 = Get_Field(d1, d2, w, b, False)
                    If b Then GoTo exit_proc
                    'device darf keine AZZO Krankheit haben 
                    'Wiedereingliederung   oder Lehrlinge mit Krankheit
                    b1 = Check_Stamm_Gueltig(Key, b)
                    If b Then GoTo exit_proc
                    ' With a zone chosen, a missing right is inserted only if Check_MaxTransponder
                    ' allows it, and an existing one is rewritten only if its zone differs.
                    ' Example: stored "3" with zone 3 chosen gives b2 False, so the pair is
                    ' skipped.
                    If ZzoneNr > 0 Then
                        If w1 = "" Then
                            b2 = Check_MaxTransponder(xdevice(DevNo).DeviceNr, Key, StammLeistung(dc))
                        Else
                            b2 = (valI(w1, False) <> ZzoneNr)
                        End If
                        If b2 Then
                            If Not Insert_Device_Rechte(Key, _
                                    xdevice(DevNo).DeviceNr, ZzoneNr, _
                                    bediener, xdevice(DevNo).DeviceMndt, _
                                    False, True, b1, False, insok, xok) Then
                                b = True
                                GoTo exit_proc
                            End If
                            ' Counted only when either out flag, insok or xok, comes back set.
                            If insok Or xok Then
                                incrI(RechteZaehler, 1)
                                xinsok = True
                            End If
                        End If
                    Else
                        ' Without a zone, only pairs with a stored right are deleted, and each
                        ' successful delete counts whatever deleok returns.
                        b2 = (w1 <> "")
                        If b2 Then
                            If Not Delete_Device_Rechte(Key, _
                                    xdevice(DevNo).DeviceNr, bediener, _
                                    xdevice(DevNo).DeviceMndt, False, _
                                    b1, True, False, deleok) Then
                                b = True
                                GoTo exit_proc
                            End If
                            incrI(RechteZaehler, 1)
                            xinsok = True
                        End If
                    End If
                    ' The change stamp is written for each pair that changed, and the source row
                    ' is redrawn only when RefreshStamm is set.
                    If xinsok Then
                        Update_StammAenderung(Key, bediener, False)
                        If RefreshStamm Then
                            Refresh_Stamm_lv12(Nothing, lvi, Key, False)
                        End If
                    End If
                    incrI(StammZaehler, 1)
                    ' Integer percent of pairs done; the label is redrawn only when it changes.
                    ' Example: 5 of 12 pairs gives 500 \ 12 = 41, and the sixth gives 50. Between
                    ' changes DoEvents keeps the window responsive.
                    ActSel = (StammZaehler * 100) \ MaxSel
                    If ActSel <> ActPerc Then
                        ActPerc = ActSel
                        Me.lblInfo.Text = using1I("( # % )", ActPerc)
                        Me.lblInfo.Refresh()
                        pause(30)
                    Else
                        DoEvents(False)
                    End If
                Next i
            End If
        Next

' Errors roll back and leave "cancel" in Me.Tag without touching the result tags. Commit runs only
' when at least one right changed, and a failed commit rolls back and also returns "cancel".
exit_proc:
        Erase StammLeistung
        If b Then
            Call Rollback()
            Me.Tag = "cancel"
            Exit Sub
        Else
            Me.Tag = "ok"
            If RechteZaehler > 0 Then
                If Not Commit() Then
                    Call Rollback()
                    Me.Tag = "cancel"
                    Exit Sub
                End If
            End If
        End If
        ' On success the caller reads the change count here, in place of the mode string the OK
        ' handler checked.
        cmdOk.Tag = CStr(RechteZaehler) 'zähler
        cmdEsc.Tag = CStr(StammNo) 'stammnummnern
    End Sub

    '** method		cmdEsc_Click
    '**
    ' * argument	eventSender 	System.Object
    ' * argument	eventArgs 	System.EventArgs
    ' */
    '##ModelId=3E2C98470051
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' Esc is ignored while a batch runs, and DialogResult None keeps the click from closing
        ' the form.
        If MousePointer <> 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        Me.Tag = "cancel"
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    '** method		cmdOk_Click
    '**
    ' * argument	eventSender 	System.Object
    ' * argument	eventArgs 	System.EventArgs
    ' */
    '##ModelId=3E2C98470053
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' OK needs a zone row, or the "---" row, selected; without one it beeps and returns focus
        ' to the zone list. A click during a running batch is ignored.
        If Me.lvZeitzonen.SelectedItem Is Nothing Then
            BeepZ()
            Me.lvZeitzonen.Focus()
            Exit Sub
        End If
        If MousePointer <> 0 Then
            Exit Sub
        End If
        MousePointer = 11
        cmdEsc.Enabled = False
        ' The mode string the caller put in cmdOk.Tag picks the source: "Key_Stamms" uses the main
        ' form's lv2 with keys from position 6 and redraws its rows, and anything else uses the
        ' card list with keys from position 15.
        If CStr(Me.cmdOk.Tag) = "Key_Stamms" Then
            cmdOk_lv2(My.Forms.els5F.lv2, 6, True)
        Else
            cmdOk_lv2(My.Forms.cardshowF.lvCardShow, 15, False)
        End If
        System.Windows.Forms.Application.DoEvents()
        MousePointer = 0
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulOk
        ' DialogResult is OK even when the batch rolled back; the outcome is in Me.Tag.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    '** method		cmdSetAll_Click
    '**
    ' * argument	eventSender 	System.Object
    ' * argument	eventArgs 	System.EventArgs
    ' */
    '##ModelId=3E2C98470055
    Private Sub cmdSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAll.Click
        Dim lc As Integer

        With lvDevices
            ' Selects every device and focuses the last row; the Shown handler also calls this to
            ' preselect devices. With zero rows the focus step is skipped.
            .SelectAll()
            lc = .ListItems.Count
            If lc > 0 Then
                .ListItems.Item(lc - 1).EnsureVisible()
                .ListItems.Item(lc - 1).Focused = True
            End If
        End With

    End Sub

    '** method		cmdUnSetAll_Click
    '**
    ' * argument	eventSender 	System.Object
    ' * argument	eventArgs 	System.EventArgs
    ' */
    '##ModelId=3E2C98470056
    Private Sub cmdUnSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnSetAll.Click
        With lvDevices
            .UnSelectAll()
            If .ListItems.Count > 0 Then
                .ListItems.Item(0).EnsureVisible()
                .ListItems.Item(0).Focused = True
            End If
        End With
    End Sub

    '** method		granteditF_KeyDown
    '**
    ' * argument	eventSender Object
    ' * argument	eventArgs 	System.Windows.Forms.KeyEventArgs
    ' */
    '##ModelId=3E2C98470057
    Private Sub granteditF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 without Shift, Ctrl or Alt opens help through the main form.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    My.Forms.els5F.ShowHelpContextID(0)
            End Select
        End If
    End Sub

    '**
    ' * method		granteditF_Shown
    ' * Beschreibung
    ' *
    ' * argument 	sender 	System.Object
    ' * argument 	e 	System.EventArgs
    ' */
    '##ModelId=3E2C984700ED
    Private Sub granteditF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim i As Integer
        Dim ln As Integer
        Dim Lvi As System.Windows.Forms.ListViewItem
        Dim a As Integer
        Dim deviceLocal As Boolean
        ' Returns at once while findF_Active is set, leaving the lists untouched.
        If findF_Active Then Exit Sub

        MousePointer = 11
        Me.Refresh()

        ' Rows 1..ln of xdevice are listed, and they are preselected when ln is below 10 or
        ' lvDevices.Tag is "1". Example: Tag "7" fills and selects 7 rows, while Tag "25" with an
        ' empty lvDevices.Tag lists 25 unselected rows.
        ln = valI(Me.Tag, False)
        deviceLocal = ln < 10 Or CStr(lvDevices.Tag) = "1"

        With Me.lvDevices
            For i = 1 To ln
                a = Select_MapIcon(xdevice(i).DeviceTyp, xdevice(i).DeviceNr)
                Lvi = .ListItems.Add(xdevice(i).DeviceDesc, a)
                Lvi.Tag = i
                Lvi.SubItems.Add(xdevice(i).LeserNr)
                Lvi.SubItems.Add(xdevice(i).DeviceNr)
            Next i
        End With

        If deviceLocal Then
            cmdSetAll_Click(Me.cmdSetAll, New System.EventArgs())
        End If

        Get_Zeitzonen_cb(-2, Me.cbZzone)

        With Me.lvZeitzonen
            With .ListItems
                ' First row carries "---", the tag that makes cmdOk_lv2 delete rights instead of
                ' assigning them.
                Lvi = .Add(LG(540), 9)
                Lvi.SubItems.Add("---")
                Lvi.Tag = Lvi.SubItems.Item(1).Text

                If Me.cbZzone.ListCount > 0 Then
                    ln = Me.cbZzone.ListCount
                    For i = 1 To ln

                        ' Each combo text loses its first five characters for the caption, the
                        ' combo's ItemData becomes the row's number and tag, and the last row gets
                        ' focus.
                        Lvi = .Add(Mid(Me.cbZzone.List(i - 1), 6), 2)
                        Lvi.SubItems.Add(Me.cbZzone.ItemData(i - 1))
                        Lvi.Tag = Lvi.SubItems.Item(1).Text
                        If i = Me.cbZzone.Items.Count Then
                            xSetFocused(Lvi, True)
                        End If
                    Next i
                End If
            End With
        End With
        ' Esc becomes usable only after both lists are filled, and UnloadMode returns to ulUser so
        ' a window close now counts as cancel.
        Me.cmdEsc.Enabled = True
        MousePointer = 0
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    '** method		Form_Load
    '**
    ' * argument	eventSender 	System.Object
    ' * argument	eventArgs 	System.EventArgs
    ' */
    '##ModelId=3E2C984700EE
    Private Sub granteditF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub
        FormLoaded = True
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.CenterToParent()

        Dim text1 As String

        text1 = LG(380) 'zeitzone
        Me.Text = using1S(LG(607), text1) 'Zuordnen und Löschen/devices

        With lvDevices
            .SmallIcons = My.Forms.els5F.imgSmallIcons
            .ColumnHeaders.Add(LG(255), 140)
            ' Reader column width grows with LeserNrLen at 7 pixels per character and never drops
            ' below 80. Example: a length of 14 gives 98.
            .ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(169), 50, System.Windows.Forms.HorizontalAlignment.Center)
            .FitColumnWidth0(0, 140)
        End With

        With lvZeitzonen
            .SmallIcons = My.Forms.els5F.imgSmallIcons

            .ColumnHeaders.Add(LG(149), 180)
            .ColumnHeaders.Add(LG(539), 47, System.Windows.Forms.HorizontalAlignment.Center)
            .FitColumnWidth0(0, 180)
        End With

        Me.lblInfo.Text = LG(608)
        'Markierung aufheben
        Me.cmdUnSetAll.Text = LG(7)
        'Markiere alle
        Me.cmdSetAll.Text = LG(8)
        'OK
        Me.cmdOk.Text = LG(9)
        'Esc
        Me.cmdEsc.Text = LG(10)
        ' Stays disabled until the Shown handler has filled the lists.
        Me.cmdEsc.Enabled = False
    End Sub

    '**
    ' * method		Form_QueryUnload
    ' * Beschreibung
    ' *
    ' * argument 	eventSender 	System.Object
    ' * argument 	eventArgs 	System.Windows.Forms.FormClosingEventArgs
    ' */
    '##ModelId=3E2C984700DF
    Private Sub granteditF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is refused while a batch or list fill is running.
        If MousePointer <> 0 Then
            eventArgs.Cancel = True
            Exit Sub
        End If

        ' A close that came from neither OK, Esc nor Unload leaves UnloadMode at ulUser and is
        ' reported as "cancel".
        If Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
        End If
    End Sub

    Private Sub granteditF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    '**
    ' * method		lvDevices_xStartFind1
    ' * Beschreibung
    ' *
    ' * argument 	FindNext 	Boolean
    ' * argument 	findlvF_loaded 	Boolean
    ' */
    '##ModelId=3E776B850216
    Private Sub lvDevices_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
        ' Searches lvDevices with its own find form f1 and reports back through the ByRef flag
        ' that a find form is loaded.
        TVLV_FCT.Find_lv(Me, f1, lvDevices, FindNext)
        findlvF_loaded = True
    End Sub

    '**
    ' * method		lvZeitzonen_xStartFind1
    ' * Beschreibung
    ' *
    ' * argument 	FindNext 	Boolean
    ' * argument 	findlvF_loaded 	Boolean
    ' */
    '##ModelId=3E776B85024F
    Private Sub lvZeitzonen_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
        ' Same search for lvZeitzonen, using f2.
        TVLV_FCT.Find_lv(Me, f2, lvZeitzonen, FindNext)
        findlvF_loaded = True
    End Sub

End Class
