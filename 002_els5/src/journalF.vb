' Shows the journal entries in the list view lvJournal, filtered by user and action chosen in the
' modal search1F dialog, with printing, view switching, find and, for DBA users, deletion of old
' entries. Load restores the saved size and window state and builds the columns, menu texts and
' toolbar; Shown runs the search dialog once and fills the list through USER1.Get_Journal_lv1.
' Closing is deferred: while UnloadMode is ulUser, close requests are cancelled and sent to
' StartUnloadTimer, whose tick calls Unload. Unload saves the window geometry and sets ulUnload so
' the next Close passes FormClosing. Resizing is debounced through ResizeTimer and the static
' state in xResizeTimer.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class journalF
    Inherits System.Windows.Forms.Form
    '---------------------------------------------------------------------------------------
    ' Modul    : journalF
    ' Descr.   : Anzeige Journal_SQL
    '---------------------------------------------------------------------------------------
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Polls every 10 ms while a resize is pending; the column fit runs only after xResizeTimer
    ''' reports 400 ms with no further Resize event.
    ''' </summary>
    Private WithEvents ResizeTimer As New System.Windows.Forms.Timer
    Private imgList1 As ImageList
    Private imgList2 As ImageList
    ''' <summary>
    ''' Find window handle, filled through TVLV_FCT.Find_lv and passed to ELS5_FCT.UnloadNewFindLvF
    ''' when the form unloads.
    ''' </summary>
    Private f1 As findlvF

    ''' <summary>
    ''' Offset from a view-mode index to its toolbar button: mode n (0 to 3) is tbToolBar.Items(n +
    ''' 8), matching the images and tooltips set in Load.
    ''' </summary>
    Private Const LISTVIEW_BUTTON As Short = 8

    ' variables to handle unload (or show start-menu)

    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

    ''' <summary>
    ''' Holds the last pointer code set through MousePointer; only vbDefault, vbHourglass and 13 are
    ''' accepted.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' True from Load until Shown, so Resize events caused by restoring the stored size do not
    ''' start the resize timer.
    ''' </summary>
    Private LoadingForm As Boolean
    ''' <summary>
    ''' Keeps Shown's setup and search dialog to one run per load; Unload clears it.
    ''' </summary>
    Private InitDone As Boolean

    ''' <summary>
    ''' Set on an unmodified Escape KeyDown, so only a full press and release on this form triggers
    ''' the close in KeyUp.
    ''' </summary>
    Private EscKeyDown As Boolean

    '   / forms default interface
    Public Sub Unload()
        ' The find window is unloaded before the geometry is saved and the form closes.
        Call ELS5_FCT.UnloadNewFindLvF(f1)

        With Me
            ' A minimized form saves nothing, so the previously stored size and state stay in
            ' effect for the next load.
            If .WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                'DO NOTHING
            ElseIf .WindowState = System.Windows.Forms.FormWindowState.Maximized Then
                ' Maximized saves only the state, leaving the last stored normal width and height
                ' for Load to restore first.
                Call SaveSetting(AppTitle, "Settings", "journalF_WindowState", CStr(FormWindowStateConstants.vbMaximized))
            Else
                Call SaveSetting(AppTitle, "Settings", "journalF_PWidth", CStr(.Width))
                Call SaveSetting(AppTitle, "Settings", "journalF_PHeight", CStr(.Height))
                Call SaveSetting(AppTitle, "Settings", "journalF_WindowState", CStr(FormWindowStateConstants.vbNormal))
            End If
        End With

        ' Setting ulUnload before Close is required: FormClosing cancels every close while
        ' UnloadMode is ulUser.
        InitDone = False
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps VB6-style pointer codes to WinForms cursors; 13 selects AppStarting, and any other
    ''' unlisted value raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal aValue As Integer)

            FormMousePtr = aValue

            Select Case FormMousePtr
                Case vbDefault : Me.Cursor = System.Windows.Forms.Cursors.Default
                Case vbHourglass : Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 : Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select

        End Set
    End Property
    Private Sub journalF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        With e
            ' Any key pressed with Shift, Control or Alt is ignored for both help and Escape
            ' handling.
            If .Shift Or .Control Or .Alt Then
                'do nothing
            Else

                Select Case .KeyCode
                    Case System.Windows.Forms.Keys.F1
                        Call els5F.ShowHelpContextID(7110)
                End Select

                ' Any other unmodified key clears EscKeyDown, so an Escape KeyUp after another key
                ' does not close the form.
                Select Case .KeyCode
                    Case System.Windows.Forms.Keys.Escape
                        EscKeyDown = True
                    Case Else
                        EscKeyDown = False
                End Select
            End If
        End With
    End Sub
    Private Sub journalF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        With e
            If .Shift Or .Control Or .Alt Then
                'do nothing
            Else

                Select Case .KeyCode
                    ' Closing goes through the unload timer instead of calling Unload directly
                    ' from the key handler.
                    Case System.Windows.Forms.Keys.Escape : If EscKeyDown Then Call StartUnloadTimer()
                End Select
            End If
        End With
    End Sub
    Private Sub journalF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Clears Escape state left by a key pressed before the form was shown.
        EscKeyDown = False

        If InitDone Then Exit Sub

        MousePointer = vbHourglass
        LoadingForm = False
        Me.lvJournal.Visible = True
        ' Same column fit that ResizeTimer_Tick applies after a resize.
        Me.lvJournal.FitColumnWidth0(1, 80)
        Call Me.Refresh()
        lvJournal.Tag = "Key_nothing"

        InitDone = True
        ' Item 11 is the details-view button (view index 3 plus LISTVIEW_BUTTON).
        CType(tbToolBar.Items(11), System.Windows.Forms.ToolStripButton).Checked = True
        MousePointer = vbDefault

        Dim UserName As String
        Dim AktIndex As Integer
        Dim ReturnCode As DialogResult

        ' The dialog's Tag and its cbBediener and cbAktion selections supply the filter used below
        ' and again by mView_Refresh_Click.
        ReturnCode = search1F.ShowDialog()
        Call ELS5_FCT.pause(100)

        ' If the dialog is no longer loaded the unload is scheduled, but the code below still runs
        ' until the timer fires.
        If Not search1F_loaded Then
            'damit wird das Journal-Formular automatisch entladen:
            Call StartUnloadTimer()
        End If
        If (ReturnCode = System.Windows.Forms.DialogResult.Cancel) Then
            ' On Cancel a DBA keeps a reduced form: delete and exit stay, print, search, view and
            ' refresh are hidden, and the list switches to List view. The filter variables keep
            ' their initial values for the fill below.
            If (UserIsDBA) Then
                mFile_Delete.Visible = True
                Me.tbToolBar.Items(2).Visible = True
                Me.tbToolBar.Items(1).Visible = False
                Me.tbToolBar.Items(5).Visible = False
                Me.tbToolBar.Items(10).Visible = False
                Me.tbToolBar.Items(11).Visible = False
                Me.tbToolBar.Items(13).Visible = False
                mFile_Print.Visible = False
                mSearch.Visible = False
                mView.Visible = False
                Me.lvJournal.View = System.Windows.Forms.View.List
            Else
                Call StartUnloadTimer()
                Exit Sub
            End If
        ElseIf (ReturnCode = System.Windows.Forms.DialogResult.OK) Then
            ' OK gedrückt
            AktIndex = ELS5_FCT.valI(VB.Mid(CStr(search1F.Tag), 4), False)
            ' The number is read from the fourth character of search1F.Tag onward; a Tag such as
            ' "abc3" yields user item 3, and 0 means no user filter.
            If AktIndex = 0 Then
                UserName = ""
            Else
                UserName = VB6.GetItemString(search1F.cbBediener, AktIndex)
                ' This second assignment replaces the GetItemString value, so the entry from
                ' cbBediener.List is the one used.
                UserName = search1F.cbBediener.List(AktIndex)
            End If
            ' AktIndex is reused to carry the selected action index into the list fill.
            AktIndex = search1F.cbAktion.SelectedIndex
        Else
            Call StartUnloadTimer()
            Exit Sub
        End If

        Me.Refresh()
        MousePointer = vbHourglass

        ' Fills lvJournal for the chosen user name and action index and also passes the status bar
        ' sb1.
        USER1.Get_Journal_lv1(lvJournal, UserName, AktIndex, sb1)

        MousePointer = vbDefault

        ' Restores ulUser so later close requests are cancelled and routed through the unload
        ' timer.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub
    Private Sub journalF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Me.lvJournal.DisableBackColorAutoSet = False
    End Sub
    Private Sub journalF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        Me.lvJournal.DisableBackColorAutoSet = True
    End Sub

    Private Sub journalF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The global journalF_loaded flag stops Load from running twice; Disposed clears it.
        If journalF_loaded Then Exit Sub

        journalF_loaded = True

        ' While UnloadMode is ulLoading, FormClosing does not cancel a close request.
        UnloadMode = UnloadModeEnum.ulLoading

        LoadingForm = True

        ' With no stored setting the form opens at 660 by 420, then both sides are clamped to the
        ' primary screen.
        Me.Width = valI(GetSetting(AppTitle, "Settings", "journalF_PWidth", CStr(660)), False)

        Me.Height = valI(GetSetting(AppTitle, "Settings", "journalF_PHeight", CStr(420)), False)

        If (Me.Width > Screen.PrimaryScreen.Bounds.Width) Then Me.Width = Screen.PrimaryScreen.Bounds.Width
        If (Me.Height > Screen.PrimaryScreen.Bounds.Height) Then Me.Height = Screen.PrimaryScreen.Bounds.Height

        ' Centering comes after the clamp, so it uses the final size.
        Me.CenterToScreen()

        Me.imgList1 = Me.imgLargeIcons
        Me.imgList2 = Me.imgSmallIcons

        Me.lvJournal.Icons = imgList1
        Me.lvJournal.SmallIcons = imgList2

        Me.Text = ELS5_INFO + LG(687)

        Me.lblTitle.Text = ""

        Me.lvJournal.DisplayFind = False
        ' Columns are date, user and text; DBA users get an extra right-aligned column and
        ' ShowMandant adds a centered column, so the column count depends on both flags.
        Me.lvJournal.ColumnHeaders.Add(LG(452), CPixelsX(1885)) 'date
        Me.lvJournal.ColumnHeaders.Add(LG(688)) 'user
        Me.lvJournal.ColumnHeaders.Add(LG(65), CPixelsX(1695)) 'text
        If UserIsDBA Then Me.lvJournal.ColumnHeaders.Add(LG(641), CPixelsX(945), System.Windows.Forms.HorizontalAlignment.Right) 'text
        If ShowMandant Then Me.lvJournal.ColumnHeaders.Add(LG(291), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center) 'Mandant

        With Me
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            .mFile.Text = LG(17)
            .mFile_Print.Text = LG(20)
            .mFile_Delete.Text = LG(27)
            .mFile_Exit.Text = LG(6)
            .mSearch.Text = LG(42)
            .mSearch_Find.Text = LG(42)
            .mSearch_FindNext.Text = LG(934)
            .mSearch_Search.Text = LG(935)
            .mView.Text = LG(28)
            .mView_ListMode(0).Text = LG(29)
            .mView_ListMode(1).Text = LG(30)
            .mView_ListMode(2).Text = LG(31)
            .mView_ListMode(3).Text = LG(32)
            .mView_Refresh.Text = LG(33)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            With .tbToolBar
                ' Toolbar images 1 to 9 are assigned in order to items 1, 2, 3, 5 and 8 to 13;
                ' items 4, 6, 7 and 12 get no image or tooltip here.
                .ImageList = Me.imgButtonIcons
                .Items(1).ToolTipText = TTText(Me.mFile_Print.Text)
                .Items(1).ImageIndex = 1

                .Items(2).ToolTipText = TTText(Me.mFile_Delete.Text)
                .Items(2).ImageIndex = 2

                .Items(3).ToolTipText = TTText(Me.mFile_Exit.Text)
                .Items(3).ImageIndex = 3

                .Items(5).ToolTipText = TTText(Me.mSearch_Search.Text)
                .Items(5).ImageIndex = 4

                .Items(8).ToolTipText = TTText(Me.mView_ListMode(0).Text)
                .Items(8).ImageIndex = 5

                .Items(9).ToolTipText = TTText(Me.mView_ListMode(1).Text)
                .Items(9).ImageIndex = 6

                .Items(10).ToolTipText = TTText(Me.mView_ListMode(2).Text)
                .Items(10).ImageIndex = 7

                .Items(11).ToolTipText = TTText(Me.mView_ListMode(3).Text)
                .Items(11).ImageIndex = 8

                .Items(13).ToolTipText = TTText(Me.mView_Refresh.Text)
                .Items(13).ImageIndex = 9

            End With
        End With

        EscKeyDown = False
        ' The window state is restored last, after the size and centering; CFormWindowState
        ' converts the stored VB6 constant.
        Me.WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "journalF_WindowState", CStr(FormWindowStateConstants.vbNormal)), False))

    End Sub
    Private Sub journalF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        '   Fenster soll beliebig verkleinert werden können...
        If LoadingForm Then Exit Sub

        ' Each Resize event restarts the 400 ms quiet period; the timer is only switched on if it
        ' is not already running.
        Call xResizeTimer(400, 1)
        If Not ResizeTimer.Enabled Then
            ResizeTimer.Interval = 10
            ResizeTimer.Enabled = True
        End If
    End Sub

    Private Sub journalF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closes requested while in ulUser mode are cancelled and deferred to the unload timer; in
        ' other modes the close proceeds.
        If UnloadMode = UnloadModeEnum.ulUser Then
            Call StartUnloadTimer()
            e.Cancel = True
        End If
    End Sub
    Private Sub journalF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' Clears the global flag so a later instance of the form runs Load again.
        journalF_loaded = False

    End Sub
    Private Sub lvJournal_ColumnClickX(ByRef SortOk As Boolean) Handles lvJournal.ColumnClickX

        ' Column-header sorting is refused for this list, with a beep.
        SortOk = False
        ELS5_FCT.BeepZ()

    End Sub
    Private Sub lvJournal_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvJournal.xStartFind
        Call TVLV_FCT.Find_lv(Me, f1, lvJournal, FindNext)
        ' Reports back to the list view that the find window is loaded.
        findlvF_loaded = True
    End Sub
    Public Sub mFile_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
        '----------------------------------------------------------------------
        Call StartUnloadTimer()
        '----------------------------------------------------------------------
    End Sub

    Public Sub mFile_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Print.Click

        'Save as XML
        Dim ExportFileX As String

        ' The export file name is prefixed with the session id.
        ExportFileX = TS_SESSION_ID + "journal.$$$"
        Call PRINT_LV.Print_ListView_lv(Me, lvJournal, LG(687), lblTitle.Text, ExportFileX, False)

    End Sub
    Public Sub mFile_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Delete.Click

        Dim ActDate As String
        Dim ActYear As Integer
        Dim ActMth As Integer
        Dim i As Integer
        Dim DeleteDate As String
        Dim DeleteTxt As String
        Dim MinDate As String
        Dim MinTS As String
        Dim SQLStr As String
        Dim errcode As Integer
        Dim errWrongDate As Boolean
        Dim errN As Boolean
        Dim Erg As Boolean

        ' DateString is month-day-year, so characters 7 to 10 give the year and characters 1 and 2
        ' the month.
        ActDate = DateString
        ActYear = valI(VB.Mid(ActDate, 7, 4), False)
        ActMth = valI(VB.Mid(ActDate, 1, 2), False)

        ' Steps back MaxListMonths months with year wrap; month 2 with MaxListMonths 3 goes to 1,
        ' then 12 of the previous year, then 11.
        For i = 1 To MaxListMonths
            ActMth = ActMth - 1
            If ActMth = 0 Then
                ActMth = 12
                ActYear = ActYear - 1
            End If
        Next i

        ' The cutoff is shown to the user as day 1 of the computed month, in day.month.year order
        ' with a two-digit month from str0.
        DeleteDate = "1." & ELS5_FCT.str0(ActMth, 2) & "." & ActYear

        If ELS5_FCT.MsgBox1(USINGX.using1S(LG(689), DeleteDate), MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
            Me.MousePointer = vbHourglass
            ' Reads the oldest journal date; on errN the pointer is reset and nothing is deleted.
            MinDate = Get_Field("quadalin.Journal", "min(Datum)", "", errN, False)
            If errN Then
                Me.MousePointer = vbDefault
                Exit Sub
            End If
            If MinDate <> "" Then
                ' Expects the value to start in year-month-day form with dashes, so the first ten
                ' characters minus dashes form a yyyymmdd number comparable with MinTS (yyyymm01).
                MinDate = Replace(VB.Mid(MinDate, 1, 10), "-", "", 1, -1, CompareMethod.Text)
                MinTS = ActYear & ELS5_FCT.str0(ActMth, 2) & "01"
                ' errWrongDate is true only when entries older than the cutoff exist, which is the
                ' case that triggers the delete; an empty MinDate leaves it false.
                errWrongDate = CInt(MinDate) < CInt(MinTS)
            End If
            If errWrongDate Then
                DeleteTxt = USINGX.using1S(LG(646), DeleteDate)
                ' The cutoff is rebuilt as a timestamp at midnight on day 1 and converted by
                ' DATABASE.Convert_DateTime before it goes into the SQL.
                MinDate = ActYear & "-" & ELS5_FCT.str0(ActMth, 2) & "-01 00:00:00"
                MinDate = DATABASE.Convert_DateTime(MinDate)
                ' The two # placeholders are filled in order with the table name and the converted
                ' cutoff.
                SQLStr = USINGX.using2S("delete from # where Datum < #", "quadalin.Journal", MinDate)

                errcode = 0
                ' If the delete call returns False the pointer is reset and the method returns
                ' without a message.
                If Not DATABASE.SQL_ExecDeleteStatement("Journal", "", DeleteTxt, SQLStr, 100, Erg, bediener, errcode, True) Then Me.MousePointer = vbDefault : Exit Sub
            End If

            ' The deleted message also appears when nothing was older than the cutoff; if the
            ' delete ran but Erg is False, LG(691) is shown and search1F is unloaded if loaded.
            If Erg Or Not errWrongDate Then
                Call ELS5_FCT.MsgBox1(LG(690), vbInformation, "") ' Journal-Einträge gelöscht.
            Else
                Call ELS5_FCT.MsgBox1(USINGX.using1S(LG(691), DeleteDate), vbInformation, "")
                If search1F_loaded Then
                    search1F.Unload()
                End If
            End If
            Me.MousePointer = vbDefault
        End If

    End Sub
    Public Sub mSearch_Find_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSearch_Find.Click
        lvJournal.ShowFindWindow(False)
    End Sub

    Public Sub mSearch_FindNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSearch_FindNext.Click
        lvJournal.ShowFindWindow(True)
    End Sub

    Public Sub mSearch_Search_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSearch_Search.Click

        Dim UserName As String
        Dim AktIndex As Integer
        Dim ReturnCode As DialogResult

        ' UnloadMode is ulLoading while the dialog is open, so FormClosing does not cancel during
        ' that time; ulUser is restored right after.
        UnloadMode = UnloadModeEnum.ulLoading
        ReturnCode = search1F.ShowDialog()
        ELS5_FCT.DoEvents(False)
        UnloadMode = UnloadModeEnum.ulUser

        If (ReturnCode = System.Windows.Forms.DialogResult.OK) Then
            ' OK gedrückt
            AktIndex = ELS5_FCT.valI(VB.Mid(CStr(search1F.Tag), 4), False)
            If AktIndex = 0 Then
                UserName = ""
            Else
                ' Unlike Shown, only GetItemString supplies the user name here.
                UserName = VB6.GetItemString(search1F.cbBediener, AktIndex)
            End If
            AktIndex = search1F.cbAktion.SelectedIndex
        Else
            ' Any result but OK leaves the current list unchanged.
            Exit Sub
        End If

        MousePointer = vbHourglass

        USER1.Get_Journal_lv1(lvJournal, UserName, AktIndex, sb1)

        MousePointer = vbDefault
    End Sub

    Public Sub mView_ListMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click

        Dim DestView As Short
        Dim JFLVView As Integer

        ' The current view is converted to the same 0 to 3 numbering, so its menu check and
        ' toolbar button are cleared before the new ones are set.
        DestView = Me.mView_ListMode.GetIndex(CType(sender, System.Windows.Forms.ToolStripMenuItem))
        JFLVView = ELS5_FCT.CToVb6LvView(Me.lvJournal.View)
        Me.mView_ListMode.Item(JFLVView).Checked = False
        CType(tbToolBar.Items(JFLVView + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = False
        Me.lvJournal.View = ELS5_FCT.CToVb8LvView(DestView)
        Me.mView_ListMode.Item(DestView).Checked = True
        CType(tbToolBar.Items(DestView + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True

    End Sub

    Public Sub mView_Refresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_Refresh.Click
        ' full refresh of list-view...
        Dim UserName As String
        Dim index As Integer

        MousePointer = vbHourglass

        ' A refresh always switches to the details view first.
        If Me.mView_ListMode.Item(3).Checked = False Then Call mView_ListMode_Click(mView_ListMode.Item(3), New System.EventArgs())

        ' Reuses the filter left in search1F from the last search, with no dialog shown.
        index = ELS5_FCT.valI(VB.Mid(CStr(search1F.Tag), 4), False)
        If index = 0 Then
            UserName = ""
        Else
            UserName = VB6.GetItemString(search1F.cbBediener, index)
        End If
        index = search1F.cbAktion.SelectedIndex

        USER1.Get_Journal_lv1(lvJournal, UserName, index, sb1)
        lvJournal.Focus()

        MousePointer = vbDefault
        ' dont reposition, at least not for the moment...
    End Sub
    ''' <summary>
    ''' Dispatches on the button's Tag string to the matching menu handler; a Tag not listed does
    ''' nothing.
    ''' </summary>
    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click, _tbToolBar_Button9.Click, _tbToolBar_Button10.Click, _tbToolBar_Button11.Click, _tbToolBar_Button12.Click, _tbToolBar_Button13.Click, _tbToolBar_Button14.Click

        Dim ButtonKey As String

        ButtonKey = CStr(CType(sender, System.Windows.Forms.ToolStripItem).Tag)

        Select Case ButtonKey
            Case "Print" : Call mFile_Print_Click(mFile_Print, New System.EventArgs())
            Case "Delete" : Call mFile_Delete_Click(mFile_Delete, New System.EventArgs())
            Case "Exit" : Call mFile_Exit_Click(mFile_Exit, New System.EventArgs())
            Case "Search" : Call mSearch_Search_Click(mSearch_Search, New System.EventArgs())
            Case "ViewLarge" : Call mView_ListMode_Click(mView_ListMode.Item(0), New System.EventArgs())
            Case "ViewSmall" : Call mView_ListMode_Click(mView_ListMode.Item(1), New System.EventArgs())
            Case "ViewList" : Call mView_ListMode_Click(mView_ListMode.Item(2), New System.EventArgs())
            Case "ViewDetails" : Call mView_ListMode_Click(mView_ListMode.Item(3), New System.EventArgs())
            Case "Refresh" : Call mView_Refresh_Click(mView_Refresh, New System.EventArgs())
        End Select
    End Sub

    '   --------------------------------------------------------------------
    '       Resize-Funktion mit zeitlicher Verzögerung
    '       Der Resize-code wird bei jeder Bewegung ausgeführt, also..
    '       Zeitverzögerung einfügen - wenn kein Resize ereignis eintritt
    '       (also für x ms Ruhe ist...)...

    '   Timerfunktion
    Private Function xResizeTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        ' Static values shared between the start call (mode 1) and the check calls (mode 2) from
        ' ResizeTimer_Tick.
        Static StartTime As Integer
        Static MaxTime As Integer
        Dim nowTime As Integer
        Select Case mode
            Case 1 ' start...
                StartTime = Get_TickCount()
                MaxTime = msec
            Case 2 ' end...
                nowTime = Get_TickCount()
                ' If the tick count wrapped below StartTime, the wait is treated as finished
                ' instead of waiting on a negative difference.
                If StartTime <= nowTime Then    ' normal
                    If nowTime - StartTime >= MaxTime Then
                        MaxTime = 0
                        xResizeTimer = True
                    End If
                Else                            ' overflow DWord...
                    MaxTime = 0
                    xResizeTimer = True
                End If
        End Select

    End Function

    Private Sub ResizeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResizeTimer.Tick
        ' Returns on each tick until 400 ms have passed since the last Resize event.
        If xResizeTimer(0, 2) = False Then Exit Sub

        ResizeTimer.Enabled = False
        lvJournal.FitColumnWidth0(1, 80)
    End Sub
    Private Sub StartUnloadTimer()
        ' The 40 ms delay lets the key, menu or FormClosing handler that asked for the close
        ' return before Unload calls Close.
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Disabled before Unload so the tick calls Unload only once.
        UnloadTimer.Enabled = False
        Call Unload()
    End Sub
End Class
