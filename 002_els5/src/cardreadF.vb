' Shows card reads in a list view and lets the user open the master record behind a selected card,
' print the list, switch the view mode and search it. Load builds the columns, menus and toolbar
' from localized texts and saved settings, and Shown finishes setup once per instance. Escape,
' Exit, the toolbar and the system menu all route through StartUnloadTimer, whose tick calls
' Unload to save settings and close. UnloadMode tells FormClosing whether to cancel a close and
' send it that way. StammIsActive and PrintIsActive mark editing and printing so that Activated
' keeps the form in front.
#Region "Imports"
Imports cyvilor
#End Region 'Imports

Friend Class cardreadF
    Inherits System.Windows.Forms.Form

#Region "Buttons, ToolTipText und GotFocus Aenderungen"
    ''' <summary>
    ''' Offset from a view-mode index (0 large icons to 3 details) to its toolbar button; e.g. index
    ''' 3 maps to toolbar item 7, the button Shown checks at start.
    ''' </summary>
    Private Const LISTVIEW_BUTTON As Short = 4
#End Region 'Toolbar

    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Decides whether FormClosing cancels: ulUser, set at the end of Shown, turns a close into a
    ''' timer-driven unload, while ulLoading and ulUnload let Close go through.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Defers the unload by 40 ms so it runs after the current key, menu or close event has
    ''' returned; setting ulUnload here also stops FormClosing from cancelling again before the
    ''' tick.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    ''' <summary>
    ''' Releases the search form and saves form and list view settings before closing; InitDone is
    ''' cleared and UnloadMode set to ulUnload so the Close call below is not cancelled by
    ''' FormClosing.
    ''' </summary>
    Public Sub Unload()
        UnloadNewFindLvF(f1)
        SaveFormSettings(Me)
        SaveListViewSettings(Me, lvCardread)

        InitDone = False
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Maps pointer codes to cursors: 0 default, 11 wait, 13 app starting; any other value raises
    ''' run-time error 5, after the code has already been stored in FormMousePtr.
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
                    Err.Raise(5)
            End Select

        End Set
    End Property

    Private imgList1 As System.Windows.Forms.ImageList 'für LargeIcons
    Private imgList2 As System.Windows.Forms.ImageList 'für SmallIcons

    Private InitDone As Boolean
    Private EscKeyDown As Boolean

    Private PrintIsActive As Boolean
    Private StammIsActive As Boolean

    Private f1 As findlvF

    ''' <summary>
    ''' Only unmodified keys count here. EscKeyDown records whether the last unmodified key pressed
    ''' on this form was Escape; any other key clears it.
    ''' </summary>
    Private Sub cardreadF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode

                Case Keys.F1 : els5F.ShowHelpContextID(6410)
            End Select
            Select Case e.KeyCode

                Case Keys.Escape : EscKeyDown = True
                Case Else : EscKeyDown = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Escape closes the form only if its key-down was also seen here, so an Escape pressed in
    ''' another window and released over this one does nothing.
    ''' </summary>
    Private Sub cardreadF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode

                Case Keys.Escape : If EscKeyDown Then StartUnloadTimer()
            End Select
        End If
    End Sub

    Private Sub cardreadF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        EscKeyDown = False
        ' Setup runs once per instance, guarded by InitDone; the reset of UnloadMode to ulUser
        ' below runs on every Shown, so from then on a system-menu close is intercepted.
        If Not InitDone Then

            MousePointer = 11

            ' DoEvents lets the wait cursor paint before the rest of setup.
            System.Windows.Forms.Application.DoEvents()

            'Zeile markieren
            CType(tbToolBar.Items.Item(7), System.Windows.Forms.ToolStripButton).Checked = True

            lvCardread.Tag = "Key_nothing"

            InitDone = True

            Me.BringToFront()
            MousePointer = 0
        End If
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' While the form is active the list view may set its back color itself; Deactivate switches
    ''' that off. During master editing or printing the form is pushed to the front when
    ''' reactivated.
    ''' </summary>
    Private Sub cardreadF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        lvCardread.DisableBackColorAutoSet = False

        If (StammIsActive Or PrintIsActive) Then Me.BringToFront()
    End Sub

    Private Sub cardreadF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        lvCardread.DisableBackColorAutoSet = True
    End Sub
    ''' <summary>
    ''' Lets callers run the load logic before the form is shown; the cardreadF_loaded flag then
    ''' makes the later Load event a no-op, and Disposed clears the flag for the next instance.
    ''' </summary>
    Public Sub LoadForm()
        cardreadF_Load(Me, New System.EventArgs())
    End Sub
    Private Sub cardreadF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If cardreadF_loaded Then Exit Sub
        cardreadF_loaded = True

        ' ulLoading keeps FormClosing from cancelling a close while loading.
        UnloadMode = UnloadModeEnum.ulLoading
        LoadFormSettings(Me)

        '--- wird benötigt für maximieren, da beim Laden oben links in der Ecke
        Me.CenterToScreen()


        'Variablen zuweisen
        imgList1 = imgLargeIcons
        imgList2 = imgSmallIcons
        lvCardread.Icons = imgList1
        lvCardread.SmallIcons = imgList2

        'Form-Titelzeilen setzen
        Text = ELS5_INFO & LG(1075)

        'Überschrift der Titelleiste setzen
        lblTitle.Text = LG(1079)

        ''------------ collect columnheaders for listing -------------------
        With lvCardread


            'Kopfdaten für Verschiedene Pro User Rechten (normaler User, Mandantenbetrieb)

            'Spaltentitel eintragen und Spaltenbreite anpassen.
            .ColumnHeaders.Add(LG(337), CPixelsX(1885)) '-> Kartennummer
            .ColumnHeaders.Add(LG(255), CPixelsX(1885)) 'Code

            .ColumnHeaders.Add(LG(169), CPixelsX(750), System.Windows.Forms.HorizontalAlignment.Center) '-> Priv

            ' Reader column width grows with LeserNrLen at 105 units per character with 1200 as
            ' the floor; e.g. LeserNrLen 16 gives 1680, while 8 gives 840 and so 1200.
            .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), System.Windows.Forms.HorizontalAlignment.Center) '-> Ausweiskartenleser

            .ColumnHeaders.Add(LG(673), CPixelsX(1500), System.Windows.Forms.HorizontalAlignment.Center) '-> Karte

            ' The holder column and the optional client and device columns are only added for
            ' UserIsDBA; device columns also need a device flag and no Excel insert mode, so the
            ' column count varies per session.
            If UserIsDBA Then
                .ColumnHeaders.Add(LG(674), CPixelsX(1800)) '-- Karteninhaber
                If MANDANTEN_VERSION Then
                    .ColumnHeaders.Add(LG(291), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center) '-> Mand.
                End If
                If XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES Then
                    If Not IsInsertFromExcel Then
                        .ColumnHeaders.Add(LG(1180), CPixelsX(1500)) 'Device
                        .ColumnHeaders.Add(LG(525), CPixelsX(1560), System.Windows.Forms.HorizontalAlignment.Center) '-> AccessNr
                        .ColumnHeaders.Add(LG(1170), CPixelsX(1560), System.Windows.Forms.HorizontalAlignment.Center) '-> Timecounter
                        .ColumnHeaders.Add(LG(1172), CPixelsX(2100)) '-> Program
                    End If

                End If
            End If
        End With

        ' Runs after all columns are added so the saved layout is applied to this session's full
        ' column set.
        LoadListViewSettings(Me, lvCardread)

        'Menüeinträge übernehmen
        mFile.Text = LG(17) '&File
        mFile_Print.Text = LG(20)   '&Print
        mFile_Exit.Text = LG(6) '&E&xit

        mView.Text = LG(28) '& View
        mView_ListMode.Item(0).Text = LG(29) '&large Icons
        mView_ListMode.Item(1).Text = LG(30) '&small Icons
        mView_ListMode.Item(2).Text = LG(31) '&List
        mView_ListMode.Item(3).Text = LG(32) '&Details

        'ToolTips (ToolbarTexte um Accelerator-Zeichen  bereinigen)
        tbToolBar.Items.Item(1).ToolTipText = TTText(mFile_Print.Text)
        tbToolBar.Items.Item(2).ToolTipText = TTText(mFile_Exit.Text)

        tbToolBar.Items.Item(4).ToolTipText = TTText(mView_ListMode.Item(0).Text)
        tbToolBar.Items.Item(5).ToolTipText = TTText(mView_ListMode.Item(1).Text)
        tbToolBar.Items.Item(6).ToolTipText = TTText(mView_ListMode.Item(2).Text)
        tbToolBar.Items.Item(7).ToolTipText = TTText(mView_ListMode.Item(3).Text)

        'Toolbar-Bilder den entsprechenden Knoepfen zuweisen
        tbToolBar.ImageList = imgButtonIcons
        _tbToolBar_Button2.ImageIndex = 0
        _tbToolBar_Button3.ImageIndex = 1
        _tbToolBar_Button5.ImageIndex = 2
        _tbToolBar_Button6.ImageIndex = 3
        _tbToolBar_Button7.ImageIndex = 4
        _tbToolBar_Button8.ImageIndex = 5



        EscKeyDown = False

        ' Restores the window state saved under cardreadF_WindowState, defaulting to 0 when none
        ' is stored; it comes after CenterToScreen so a normal window starts centred.
        WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "cardreadF_WindowState", CStr(0)), False))

    End Sub

    ''' <summary>
    ''' Any close while UnloadMode is ulUser is cancelled and rerouted through StartUnloadTimer so
    ''' settings get saved; under ulUnload or ulLoading the close goes ahead.
    ''' </summary>
    Private Sub cardreadF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '--- do not allow to close with the system menu icon
        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
            e.Cancel = True
        End If
    End Sub
    Private Sub cardreadF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        cardreadF_loaded = False

    End Sub
    ''' <summary>
    ''' Opens the master record editor for the selected card and afterwards shows a notice if the
    ''' holder's password or device rights record differs from before. With no selection it only
    ''' beeps.
    ''' </summary>
    Private Sub lvCardread_DblClick() Handles lvCardread.DblClick
        'Änderungsmodus
        Dim Stamm_Code As String
        Dim xAccessMedium As String
        Dim xSubject As String
        Dim xInhaber As String
        Dim xOldInhaber As String
        Dim xStammCheckInOut As Boolean
        Dim xDeviceZuoNr As Integer

        Dim MyStamm As Integer
        Dim MyRecord As Integer
        Dim xKartenArt As String
        Dim xNewProgramm As Integer
        Dim xCancel As Boolean
        Dim xPW As String
        Dim xNewPW As String
        Dim i As System.Windows.Forms.ListViewItem

        If lvCardread.SelectedItem Is Nothing Then
            BeepZ()
            Exit Sub
        End If

        xSubject = ""
        MousePointer = 11

        Stamm_Code = ""
        xInhaber = ""
        xPW = ""
        With lvCardread
            i = .SelectedItem

            ' The item Name encodes the card: characters 3–4 give the card type, which decides the
            ' rest. Mifare: characters 6–19 are the access medium and 21 onward the device number;
            ' otherwise characters 6–13 and 15 onward, with character 20 or 14 skipped.
            xKartenArt = AddHk(Mid$(i.Name, 3, 2))
            If IsMifareTransponder(Mid$(xKartenArt, 2, 2)) Then 'check KartenArt only
                xAccessMedium = AddHk(Mid$(i.Name, 6, 14))
                xDeviceZuoNr = valI(Mid$(i.Name, 21), False)
            Else
                xAccessMedium = AddHk(Mid$(i.Name, 6, 8))
                xDeviceZuoNr = valI(Mid$(i.Name, 15), False)
            End If
        End With
        MyStamm = 0
        xNewProgramm = 0


        ' This first lookup supplies MyStamm, Stamm_Code and the old password xPW, used both for
        ' editing and for the comparison afterwards; if it fails the user gets a notice and
        ' nothing is edited.
        If Not Get_StammInfo("", xKartenArt, xAccessMedium, MyStamm, Stamm_Code, xInhaber, xPW, xCancel, xNewProgramm) Then
            MsgBox1(LG(642), MsgBoxStyle.Information, "")
            MousePointer = 0
            Exit Sub
        End If

        ' An editor already open for a different master type is closed first, so that Edit_Stamm
        ' opens the right one.
        If stammF_loaded Then  '6.0.3
            If stamm.StammTyp.Value <> Stamm_Code Then
                stammF.Unload()
            End If
        End If

        ' The device number is set on stamm only for the duration of Edit_Stamm and cleared right
        ' after.
        stamm.ZuoDeviceNr = xDeviceZuoNr

        StammIsActive = True

        Edit_Stamm(MyStamm, Stamm_Code, False)

        stamm.ZuoDeviceNr = 0

        'es kann Stamm aufrufen und dann Cancel
        If Not stammF_loaded OrElse CStr(stammF.Tag) = "cancel" Then GoTo ncardreadF_lvcardread_DblClick

        xOldInhaber = xInhaber
        xStammCheckInOut = False

        ' A second lookup after editing: a changed password counts as a change; if the lookup
        ' fails the flag stays False and only the device check below decides.
        If Get_StammInfo("", xKartenArt, xAccessMedium, MyStamm, Stamm_Code, xInhaber, xNewPW, xCancel, xNewProgramm) Then
            xStammCheckInOut = (xPW <> xNewPW)
        End If

        If Not xStammCheckInOut Then
            With lvCardread
                i = .SelectedItem
                ' Compares the current device rights record with the one stored in the item's Tag;
                ' a failed lookup counts as record 0, so an item whose Tag is not 0 then reports a
                ' change.
                If Not Get_Device_Rechte(MyStamm, xDeviceZuoNr, MyRecord) Then MyRecord = 0
                xStammCheckInOut = (MyRecord <> valI(CStr(i.Tag), False))
            End With
        End If

        If xStammCheckInOut Then
            pause(100)
            MsgBox1(LG(675) & vbNewLine & LG(676), MsgBoxStyle.Information, "")
        End If

' Common exit: the cancelled and the completed paths both reset StammIsActive and the cursor here.
ncardreadF_lvcardread_DblClick:

        pause(100)

        StammIsActive = False
        MousePointer = 0
    End Sub

    Private am As Boolean
    ''' <summary>
    ''' Enter acts like a double click; KeyAscii is zeroed to swallow the key, and am blocks a
    ''' nested second call while the first is still running.
    ''' </summary>
    Private Sub lvCardread_KeyPressX(ByRef KeyAscii As Integer) Handles lvCardread.KeyPressX
        If KeyAscii = Keys.Return Then
            KeyAscii = 0
            If Not am Then  '------ manchmal kann es sein das die Routine doppelt aufgerufen wird ------
                am = True
                lvCardread_DblClick()
                am = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Search runs through the shared find form f1, which Unload later releases; the handler
    ''' reports back that the find form is loaded.
    ''' </summary>
    Private Sub lvCardread_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvCardread.xStartFind
        Find_lv(Me, f1, lvCardread, FindNext)
        findlvF_loaded = True

    End Sub

    Public Sub mFile_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Exit.CLICK
        StartUnloadTimer()
    End Sub

    Public Sub mFile_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Print.CLICK
        Dim SAVE_FILE As String
        '19.03.03
        SAVE_FILE = TS_SESSION_ID & "cardread.$$$"

        ' PrintIsActive makes Activated bring this form to the front while printing.
        PrintIsActive = True
        Print_ListView_lv(Me, lvCardread, LG(1075), lblTitle.Text, SAVE_FILE, False)
        pause(100)
        PrintIsActive = False

    End Sub

    ''' <summary>
    ''' Unchecks the menu entry and toolbar button of the current view, then switches the list view
    ''' and checks the new pair; e.g. going from Details (3) to List (2) unchecks toolbar item 7 and
    ''' checks item 6.
    ''' </summary>
    Public Sub mView_ListMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_ListMode.CLICK
        Dim index As Short = mView_ListMode.GetIndex(CType(sender, System.Windows.Forms.ToolStripMenuItem))
        Dim LastIndex As Integer = CToVb6LvView(lvCardread.View)
        mView_ListMode(CShort(LastIndex)).Checked = False
        CType(tbToolBar.Items.Item(LastIndex + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = False
        lvCardread.View = CToVb8LvView(index)
        mView_ListMode(index).Checked = True
        CType(tbToolBar.Items.Item(index + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True

    End Sub

    ''' <summary>
    ''' Toolbar clicks are dispatched by the button's Tag to the matching menu handler; a Tag not
    ''' listed does nothing.
    ''' </summary>
    Private Sub tbToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click
        Select Case CStr(CType(sender, System.Windows.Forms.ToolStripItem).Tag)
            Case "Print" : mFile_Print_Click(mFile_Print, New System.EventArgs())
            Case "Exit" : mFile_Exit_Click(mFile_Exit, New System.EventArgs())
            Case "ViewLarge" : mView_ListMode_Click(mView_ListMode.Item(0), New System.EventArgs())
            Case "ViewSmall" : mView_ListMode_Click(mView_ListMode.Item(1), New System.EventArgs())
            Case "ViewList" : mView_ListMode_Click(mView_ListMode.Item(2), New System.EventArgs())
            Case "ViewDetails" : mView_ListMode_Click(mView_ListMode.Item(3), New System.EventArgs())
        End Select

    End Sub



    ''' <summary>
    ''' The timer is one-shot: it is disabled first so each StartUnloadTimer leads to a single
    ''' Unload.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
