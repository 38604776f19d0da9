' Shows the card blacklist from the table quadalin.Stamm_Blacklist in the list view lvBlackList,
' and saves and restores the window's size and state in the registry. Get_Blacklist_Cards builds
' the column headers on the first fill, then reads all rows and turns each into a list item with a
' status icon, a highlight colour and sub-items. Shown runs the first fill, and the Refresh
' command runs later fills. A click stores the selected card's key so a refresh can focus that
' card again. A user close is cancelled and sent through UnloadMode and a short timer to Unload,
' which saves the window settings before the real close.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports cyvilor
Imports System.Windows.Forms

Partial Friend Class blacklistF
    Inherits System.Windows.Forms.Form
    
    ''' <summary>
    ''' Offset from a view index (0 to 3) to its toolbar button, so views map to toolbar items 4 to
    ''' 7, the same items that get the view tooltips in Load.
    ''' </summary>
    Const LISTVIEW_BUTTON As Short = 4

    Private WithEvents UnloadTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
    Private f1 As findlvF
    ''' <summary>
    ''' Tag of the last clicked card, used by a refresh to focus that card again; cleared once it is
    ''' found and on unload.
    ''' </summary>
    Private tTypSNrX As String
    ' --------------------------------------------------------------------------------
    ' standard code (unload/close form)
    ' --------------------------------------------------------------------------------
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Does nothing while MousePointer is not 0, so Escape, Exit or a window close while a fill or
    ''' print is running leaves the form open. Otherwise it arms a 40 ms one-shot timer, so the
    ''' close happens after the current event handler has returned.
    ''' </summary>
    Private Sub StartUnloadTimer()
        If MousePointer = 0 Then
            UnloadTimer.Interval = 40
            UnloadTimer.Enabled = True
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        End If
    End Sub
    ''' <summary>
    ''' Saves settings only when the window is not minimized. When maximized, only the state is
    ''' stored, so the last normal width and height stay in the registry for the next load.
    ''' </summary>
    Public Sub Unload()
        tTypSNrX = ""
        lvBlackList.Clear(True)
        UnloadNewFindLvF(f1)
        If WindowState <> FormWindowState.Minimized Then
            If WindowState = FormWindowState.Maximized Then
                ' set window state maximized in registry
                SaveSetting(AppTitle, "Settings", "blacklistF_WindowState", CStr(FormWindowState.Maximized))
            Else
                ' normal | minimized -> save position in registry
                SaveSetting(AppTitle, "Settings", "blacklistF_PWidth", CStr(Me.Width))
                SaveSetting(AppTitle, "Settings", "blacklistF_PHeight", CStr(Me.Height))
                ' set window state normal in registry
                SaveSetting(AppTitle, "Settings", "blacklistF_WindowState", CStr(FormWindowState.Normal))
            End If
        End If
        ' set UnloadMode to avoid stop of unload process in Form_Unload-Event
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        ' unload the form
        Me.Close()
    End Sub
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Keeps the VB6-style pointer code and sets the matching cursor. Only 0, 11 and 13 are
    ''' accepted, and any other value raises error 5. A value of 0 also serves as the "not busy"
    ''' test for refresh and unload.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 '.Default
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 '.Hourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 '.AppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ' --------------------------------------------------------------------------------
    Private Function Get_Blacklist_Cards(ByVal IsRefresh As Boolean) As Boolean
        Dim TransponderTypSNr As String
        Dim dbReadRows(,) As String
        Dim lvItem As System.Windows.Forms.ListViewItem = Nothing
        Dim TTStr As String
        Dim sTable As String
        Dim sFields As String
        Dim Progress As String
        Dim p As Integer, oldpg As Integer
        Dim NumRows As Integer
        Dim ReadWhilstReading As Boolean
        Dim dbReadCount As Integer
        Dim NumFields As Integer
        '
        Dim UseSelect As String
        Dim IsBLcard As Boolean
        Dim ix As Integer, RowIndex As Integer, ColumnIndex As Integer, FocusedIndex As Integer = -1
        Dim Dtms As String, Bl_Ts As String, LetzteAenderungAm As String, LetzteAenderungVon As String, MD_Nr As String
        '
        NumFields = 9 'TransponderTypSNr","DeInitialisiert","NameVorname","Programmiert_am","Prog_Gueltig_bis","BL_TS", "LetzteAenderung_am", "LetzteAenderung_von", "MandantNr"
        If IsRefresh Then
            ' A refresh clears only the items, so the headers built on the first fill are kept;
            ' that first fill is the branch below.
            lvBlackList.Clear(False)
            sb1.Items(0).Text = "..........":   pause(100)
        Else
            ' The column order here must match the order of the sub-item writes in the loop: an
            ' optional DBA key column, five 113-wide columns, and an optional Mandant column.
            lvBlackList.ColumnHeaders.Add((LG(337)), 160)
            If UserIsDBA Then
                lvBlackList.ColumnHeaders.Add((LG(523)), 103)
            End If
            lvBlackList.ColumnHeaders.Add((LG(1446)), 113)
            lvBlackList.ColumnHeaders.Add((LG(818)), 113)
            lvBlackList.ColumnHeaders.Add((LG(1170)), 113)
            lvBlackList.ColumnHeaders.Add((LG(1418)), 113)
            lvBlackList.ColumnHeaders.Add((LG(65)), 113)
            If ShowMandant Then
                lvBlackList.ColumnHeaders.Add(LG(873), 48)
            End If
            lvBlackList.FitColumnWidth0(0, 160)
        End If
        sTable = "quadalin.Stamm_Blacklist"
        NumRows = Get_Count(sTable, "", 0, ReadWhilstReading)
        If ReadWhilstReading Then
        ElseIf NumRows = 0 Then
            sb1.Items(0).Text = using1I((LG(76)), 0)
            Get_Blacklist_Cards = True
        Else
            oldpg = 0
            ' Sized NumRows by NumFields, with indices starting at 1, as used by the loop.
            ReDim dbReadRows(NumRows, NumFields)
            sFields = "TransponderTypSNr,DeInitialisiert,NameVorname,Programmiert_am,Prog_Gueltig_bis,BL_TS,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
            UseSelect = ""
            TTStr = "order by NameVorname"
            sb1.Items(0).Text = ">> " & (LG(1445)) & " >>":   pause(200)
            ' bei mehreren MandantNr könnte hier ein CheckMandant = True stehen
            CheckMandant = True
            If Not ReadXRowsXFields(sTable, sFields, UseSelect, TTStr, NumFields, NumRows, dbReadRows, 100, dbReadCount, ReadWhilstReading, 0, 0) Then
                dbReadRows = Nothing
            Else
                Progress = (LG(1445))
                Progress &= " ..... ( # % )"
                sb1.Items(0).Text = using1I(Progress, oldpg)
                ' Current timestamp, built from the date integer followed by the time padded by
                ' str0 to four digits, so it compares as one number with DateTimeDbToDouble
                ' values.
                Dim TStamp As Double = Val(CStr(DateToInteger()) & str0(TimeToInteger(), 4))
                FocusedIndex = -1
                ' dbReadCount is the number of rows actually read, which may differ from the
                ' NumRows count.
                For ix = 1 To dbReadCount
                    TransponderTypSNr = dbReadRows(ix, 1)
                    ' calculate card status:
                    '   wenn BL_TS = 0 --> immer!
                    '   wenn BL_TS < TS --> immer!
                    Dtms = DateTimeDbToSort(dbReadRows(ix, 4))
                    ' Bl_Ts holds the fifth field (Prog_Gueltig_bis in sFields order), and
                    ' IsBLcard is True when that time is earlier than TStamp.
                    Bl_Ts = DateTimeDbToSort(dbReadRows(ix, 5))
                    LetzteAenderungAm = DateTimeDbToSort(dbReadRows(ix, 7))
                    LetzteAenderungVon = dbReadRows(ix, 8)
                    MD_Nr = dbReadRows(ix, 9)
                    IsBLcard = (DateTimeDbToDouble(Bl_Ts) < TStamp)
                    ' A DeInitialisiert value of "0" gets icon 2 and a status text that depends on
                    ' IsBLcard. Any other value gets icon 3 and the date from field 6 (BL_TS), or
                    ' LG(70) when field 6 is empty. The status text is written back into field 2
                    ' for the sub-item below.
                    If dbReadRows(ix, 2) = "0" Then
                        ColumnIndex = 2
                        If IsBLcard Then
                            dbReadRows(ix, 2) = ">>" & (LG(1170)) & ">>"
                        Else
                            dbReadRows(ix, 2) = ".........."
                        End If
                    Else
                        ColumnIndex = 3
                        If dbReadRows(ix, 6) = "" Then
                            dbReadRows(ix, 2) = (LG(70))
                        Else
                            dbReadRows(ix, 2) = DateTimeDbToSort(dbReadRows(ix, 6))
                        End If
                    End If
                    ' The item text is NameVorname and the image index is the icon chosen above;
                    ' Tag keeps the raw key for refocus and for lvBlackList_ClickX.
                    lvItem = lvBlackList.ListItems.Add(dbReadRows(ix, 3), ColumnIndex)
                    RowIndex = lvItem.Index()
                    lvItem.Tag = dbReadRows(ix, 1)
                    If IsBLcard Or ColumnIndex = 3 Then
                        lvItem.BackColor = Color.Cornsilk
                    End If
                    If IsRefresh Then
                        If tTypSNrX <> "" Then
                            ' Only the first row whose key matches is focused, because tTypSNrX is
                            ' cleared on the match.
                            If dbReadRows(ix, 1) = tTypSNrX Then
                                tTypSNrX = ""
                                FocusedIndex = RowIndex
                            End If
                        End If
                    End If
                    If UserIsDBA Then
                        ColumnIndex = 1
                        ' The key is shown split after two characters; for example, "AB12345678"
                        ' becomes "AB.12345678".
                        lvBlackList.xSubItems(RowIndex, ColumnIndex) = Mid(TransponderTypSNr, 1, 2) & "." & Mid(TransponderTypSNr, 3, 8)
                    Else
                        ColumnIndex = 0
                    End If
                    ' ColumnIndex now walks across the following sub-items, starting at 1 for
                    ' other users and at 2 for a DBA, in step with the header order.
                    ColumnIndex = ColumnIndex + 1
                    lvBlackList.xSubItems(RowIndex, ColumnIndex) = dbReadRows(ix, 2)
                    ColumnIndex = ColumnIndex + 1
                    lvBlackList.xSubItems(RowIndex, ColumnIndex) = Dtms
                    ColumnIndex = ColumnIndex + 1
                    lvBlackList.xSubItems(RowIndex, ColumnIndex) = Bl_Ts
                    ColumnIndex = ColumnIndex + 1
                    lvBlackList.xSubItems(RowIndex, ColumnIndex) = LetzteAenderungAm
                    ColumnIndex = ColumnIndex + 1
                    lvBlackList.xSubItems(RowIndex, ColumnIndex) = LetzteAenderungVon
                    If ShowMandant Then
                        ColumnIndex = ColumnIndex + 1
                        lvBlackList.xSubItems(RowIndex, ColumnIndex) = MD_Nr
                    End If
                    ' Integer percentage of rows done. For example, row 37 of 200 gives 3700 \ 200
                    ' = 18, and the status bar is rewritten only when this value changes.
                    p = (ix * 100) \ dbReadCount
                    If p <> oldpg Then
                        oldpg = p
                        sb1.Items(0).Text = using1I(Progress, oldpg)
                    End If
                Next
                sb1.Items(0).Text = using1I((LG(76)), lvBlackList.ListItems.Count())
                dbReadRows = Nothing
                ' After a refresh that found the clicked card, that row is centred and focused;
                ' otherwise the last item added is focused.
                If IsRefresh And FocusedIndex >= 0 Then
                    CenterListItemIndex(lvBlackList, FocusedIndex, False)
                    xSetFocused(lvBlackList.Items(FocusedIndex), False)
                Else
                    xSetFocused(lvItem, False)
                End If
                Get_Blacklist_Cards = True
            End If
        End If
    End Function
    Private EscKeyDown As Boolean
    ''' <summary>
    ''' Any other unmodified key clears the flag, so only an Escape press whose key-down reached
    ''' this form can close it on key-up.
    ''' </summary>
    Private Sub blacklistF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Escape
                    ' first keypress of ESCAPE
                    EscKeyDown = True
                Case Else
                    EscKeyDown = False
            End Select
        End If
    End Sub
    Private Sub blacklistF_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Escape
                    ' second keypress of ESCAPE
                    If EscKeyDown Then
                        StartUnloadTimer()
                    End If
            End Select
        End If
    End Sub
    Private Sub blacklistF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs only on the first showing, when no headers exist yet. Refresh and DoEvents paint
        ' the form before the long read starts, and the mode becomes ulUser only afterwards, so
        ' closes during the first fill are not cancelled.
        If lvBlackList.ColumnHeaders.Count <= 0 Then
            MousePointer = 11
            CType(tbToolBar.Items(7), System.Windows.Forms.ToolStripButton).Checked = True 'set default view to details
            Me.Refresh()
            DoEvents(False)
            Get_Blacklist_Cards(False)
            MousePointer = 0
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
        End If
    End Sub

    Private Sub blacklistF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' DisableBackColorAutoSet is True only while the form is inactive.
        lvBlackList.DisableBackColorAutoSet = False
    End Sub

    Private Sub blacklistF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        lvBlackList.DisableBackColorAutoSet = True
    End Sub

    Private Sub blacklistF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The global blacklistF_loaded flag makes this setup run once per form lifetime; Disposed
        ' resets it.
        If Not blacklistF_loaded Then
            blacklistF_loaded = True

            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            '
            Me.Width = CInt(GetSetting(AppTitle, "Settings", "blacklistF_PWidth", CStr(660)))
            Me.Height = CInt(GetSetting(AppTitle, "Settings", "blacklistF_PHeight", CStr(420)))
            ' A stored size larger than the primary screen is clamped to the screen size before
            ' the form is centred.
            If Me.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
            If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
            CenterToScreen()
            '
            lvBlackList.Icons = Nothing
            lvBlackList.SmallIcons = imgSmallIcons
            '
            Me.Text = ELS5_INFO & (LG(1445))
            lblTitle.Text = using1S((LG(545)), (LG(1445)))
            mFile.Text = (LG(17))
            mFile_Print.Text = (LG(20))
            mFile_Exit.Text = (LG(6))
            mView.Text = (LG(28))
            mView_ListMode.Item(0).Text = (LG(29))
            mView_ListMode.Item(1).Text = (LG(30))
            mView_ListMode.Item(2).Text = (LG(31))
            mView_ListMode.Item(3).Text = (LG(32))
            mView_Refresh.Text = (LG(33))
            ' following menu-item is hidden (not visible): Whitelist - Blacklist - ToggleView
            mStamm.Text = ""
            mStamm_Edit.Text = (LG(416))
            cmsStamm_Edit.Text = (LG(416))
            ' define toolbar-tooltips
            tbToolBar.Items(1).ToolTipText = TTText(mFile_Print.Text)
            tbToolBar.Items(2).ToolTipText = TTText(mFile_Exit.Text)
            tbToolBar.Items(4).ToolTipText = TTText(mView_ListMode.Item(0).Text)
            tbToolBar.Items(5).ToolTipText = TTText(mView_ListMode.Item(1).Text)
            tbToolBar.Items(6).ToolTipText = TTText(mView_ListMode.Item(2).Text)
            tbToolBar.Items(7).ToolTipText = TTText(mView_ListMode.Item(3).Text)
            tbToolBar.Items(9).ToolTipText = TTText(mView_Refresh.Text)
            lvBlackList.MultiSelect = True
            '
            EscKeyDown = False
            '
            With Me
                ' restore window state from registry
                ' catch missing registry or invalid value
                .WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "blacklistF_WindowState", CStr(0)), False))
            End With
            '
        End If
    End Sub
    Private Sub blacklistF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closes started by the user are cancelled and sent through StartUnloadTimer, so Unload
        ' can save the settings first.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer()
            e.Cancel = True
        End If
    End Sub
    Private Sub blacklistF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        blacklistF_loaded = False
    End Sub
    Private Sub lvBlackList_ClickX() Handles lvBlackList.ClickX
        If lvBlackList.SelectedItem IsNot Nothing Then
            ' Remembers the clicked card's Tag for the next refresh.
            tTypSNrX = CStr(lvBlackList.SelectedItem.Tag)
        End If
    End Sub

    Private Sub lvBlackList_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvBlackList.xStartFind
        Find_lv(Me, f1, lvBlackList, FindNext)
        ' Tells the list view that the find form is now loaded.
        findlvF_loaded = True
    End Sub
    Public Sub mFile_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Exit.Click
        StartUnloadTimer()
    End Sub
    Public Sub mFile_Print_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Print.Click
        Dim sTitle2 As String
        MousePointer = 11
        ' The print file name is prefixed with TS_SESSION_ID.
        sTitle2 = TS_SESSION_ID & "blacklist.$$$"
        Print_ListView_lv(Me, lvBlackList, (LG(1445)), lblTitle.Text, sTitle2, False)
        MousePointer = 0
    End Sub

    Public Sub mView_ListMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_ListMode.Click
        Dim Index As Short = mView_ListMode.GetIndex(CType(eventSender, System.Windows.Forms.ToolStripMenuItem))
        ' The previous view's menu item and toolbar button are unchecked before the new view is
        ' set, so only one of each stays checked.
        Dim prvI As Integer = CToVb6LvView(lvBlackList.View)
        mView_ListMode(CShort(prvI)).Checked = False
        CType(tbToolBar.Items(prvI + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = False
        lvBlackList.View = CToVb8LvView(Index)
        mView_ListMode(Index).Checked = True
        CType(tbToolBar.Items(Index + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True
    End Sub

    Private Sub mView_Refresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_Refresh.Click
        ' A refresh that starts while the form is busy is ignored.
        If MousePointer = 0 Then
            MousePointer = 11
            Get_Blacklist_Cards(True)
            MousePointer = 0
        End If
    End Sub

    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Exit.Click, _tbToolBar_Print.Click, _tbToolBar_ViewDetails.Click, _tbToolBar_ViewList.Click, _tbToolBar_ViewSmall.Click, _tbToolBar_ViewLarge.Click, _tbToolBar_Refresh.Click
        ' Each toolbar button is routed by its Tag string to the matching menu handler, so both
        ' paths share one code path.
        Select Case CStr(CType(sender, System.Windows.Forms.ToolStripItem).Tag)
            Case "Print"
                mFile_Print_Click(mFile_Print, New System.EventArgs()) 'eventargs
            Case "Exit"
                mFile_Exit_Click(mFile_Exit, New System.EventArgs()) 'eventargs
            Case "ViewLarge"
                mView_ListMode_Click(mView_ListMode.Item(0), New System.EventArgs()) 'eventargs
            Case "ViewSmall"
                mView_ListMode_Click(mView_ListMode.Item(1), New System.EventArgs()) 'eventargs
            Case "ViewList"
                mView_ListMode_Click(mView_ListMode.Item(2), New System.EventArgs()) 'eventargs
            Case "ViewDetails"
                mView_ListMode_Click(mView_ListMode.Item(3), New System.EventArgs()) 'eventargs
            Case "Refresh"
                mView_Refresh_Click(mView_Refresh, New System.EventArgs()) 'eventargs
        End Select
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Stopped first so the one-shot timer cannot call Unload a second time.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
