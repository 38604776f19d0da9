' Works out which Edit menu entries and matching toolbar buttons are shown and enabled on this
' form, based on the key stored in lv2's Tag, the selected items and the user's access rights. The
' mEditXx_Visible flags mark whole groups, and each group owns one or more mEditX entries.
' EnableEditDomcom only turns groups on, and the DisableEdit methods turn them off again, each
' checking the group flag first. The rest of the file keeps lv2's title, key and edit mode
' consistent, builds a device number list from lvX, and sets form captions and file-dependent
' menus for the current mandant.
Imports DALVOBEX.CONSTS
Imports DALVOBEX.GLOBALS
Imports HLI2ODBC4.sql.CollectionsX.GenericX
Imports els5.STAMM1


Partial Friend Class els5F
    Inherits System.Windows.Forms.Form
#Region "used to enable/disable menu"
    Private Sub EnableEditDomcom()

        Dim Key As String
        Dim ListIndex As Integer
        Dim DeviceTyp As DeviceXType
        Dim CanWR As Boolean
        Dim CheckOff As Boolean
        Dim mStat As Integer
        Dim ColStat As Boolean
        Dim _is_PZE_ As Boolean
        Dim stat1 As String = ""
        Dim SelectCount As Integer
        Dim i As Integer
        Dim Get_HhldChoice As Boolean

        ' The Tag of lv2 holds the key of the list being shown. Only the device-type keys and
        ' Key_Gruppen get past the Select below, and only Key_Gruppen sets ColStat.
        Key = CStr(CType(lv2, System.Windows.Forms.Control).Tag)

        Select Case Key

            Case "Key_Area_Devices", "Key_Devices", "Key_Handhelds", "Key_RFNM", "Key_RFNM_6D"
            Case "Key_Gruppen"
                ColStat = True
            Case Else
                Exit Sub
        End Select


        SelectCount = lv2.SelectCount
        ' With ShowMandant set, menus are added only when exactly one item is selected. Otherwise
        ' any selection count proceeds.
        If Not ShowMandant OrElse SelectCount = 1 Then

            If ColStat Then
                stat1 = "GP"
            Else
                ' Each selected item's Name carries a two-character code from position 3 and an
                ' index from position 6. For example, "ab42_17" gives stat1 "42" and a ListIndex
                ' parsed by ValI from "17". The loop stops at the first code in the lists below.
                ' If none matches, stat1 and ListIndex are left from the last selected item.
                For i = 0 To lv2.SelectCount - 1
                    With CType(lv2, System.Windows.Forms.ListView).SelectedItems(i)
                        stat1 = Mid(.Name, 3, 2)
                        ListIndex = ValI(Mid(.Name, 6), False)
                    End With

                    Select Case stat1
                        Case "11", "12", "13", "14", "15", "16", "18"
                            Get_HhldChoice = True
                            Exit For
                        Case "21", "22"
                            Get_HhldChoice = True
                            Exit For
                        Case "32", "34", "36", "3C", "3E", "3F"
                            Get_HhldChoice = True
                            Exit For
                        Case "40", "41", "42", "47", "49", "4B", "4D", "4F"
                            Get_HhldChoice = True
                            Exit For
                        Case "26", "2E", "2F", "48", "50", "53", "58", "5C", "62", "71", "28", "29"
                            Get_HhldChoice = True
                            Exit For
                    End Select


                Next

            End If

            ' These single-selection cases are tested before Case Else, so codes 04–0B, GP, 2D and
            ' 6D never reach the Get_HhldChoice checks.
            If SelectCount = 1 Then
                Select Case stat1

                    Case "04", "05", "06", "07", "08", "09"
                        mEditXx_Visible(mEdit_x4) = True
                        mEditX_Visible(mEdit_WriteData) = True
                        mEditX_Visible(mEdit_ReadEvents) = True

                    Case "0A", "0B"
                        mEditXx_Visible(mEdit_x1) = True
                        mEditX_Visible(mEdit_Connect) = True

                    Case "GP"
                        mEditXx_Visible(mEdit_x5) = True
                        mEditX_Visible(mEdit_GroupMembers) = True

                    Case "2D", "6D"
                        If ELSLINE_ONLINE2 Then
                            mEditXx_Visible(mEdit_x6) = True
                            mEditX_Visible(mEdit_HheldMode) = True
                        End If

                    Case Else
                        If Get_HhldChoice Then
                            If ELSLINE_ONLINE2 Then
                                ' A "stat" column reading ".........." sets CheckOff. Without that
                                ' column, or when its index is 0, CheckOff stays False and no
                                ' HheldMode entry is added.
                                If lv2.GetColumnTagIndex("stat", mStat) Then
                                    If mStat > 0 Then
                                        CheckOff = (lv2.SelectedItem.SubItems(mStat).Text = "..........")
                                    End If
                                    Dim DevTyp As String = stat1
                                    ' For code "42" the device type is read from stored device
                                    ' data instead of the code, so the ElsTW/ENiQ test below sees
                                    ' the looked-up type.
                                    If stat1 = "42" Then
                                        DATABASE.Get_DeviceOtherData(ListIndex, 300, "DeviceTyp", DevTyp, stat1)
                                    End If
                                    If Not CheckOff Then
                                        If MIFARE1.IsElsTWDevice(DevTyp, False) OrElse MIFARE1.IsENiQDevice(DevTyp, False) Then
                                            CheckOff = True
                                        End If
                                    End If
                                End If
                                If CheckOff Then
                                    ' Programmer and modem devices never get the HheldMode entry,
                                    ' even when CheckOff is set.
                                    DEVICE1.Is_Xxx_Device(ListIndex, DeviceTyp, _is_PZE_)
                                    If Not (DeviceTyp.IsProgramerDevice Or DeviceTyp.IsModemDevice) Then
                                        mEditXx_Visible(mEdit_x6) = True
                                        mEditX_Visible(mEdit_HheldMode) = True
                                    End If
                                End If
                            Else
                                ' When ELSLINE_ONLINE2 is off, write and read are offered only
                                ' when the "stat" column text equals LG(249).
                                If lv2.GetColumnTagIndex("stat", mStat) AndAlso mStat > 0 Then
                                    CanWR = (lv2.SelectedItem.SubItems(mStat).Text = LG(249))
                                End If
                                If CanWR Then
                                    mEditXx_Visible(mEdit_x4) = True
                                    mEditX_Visible(mEdit_WriteData) = True
                                    mEditX_Visible(mEdit_ReadEvents) = True
                                End If
                            End If
                        End If
                End Select
            End If

            ' Any matching code adds the ShowCards group, even with several items selected. The
            ' flag check keeps it from being set twice.
            If Get_HhldChoice AndAlso Not mEditXx_Visible(mEdit_x3) Then
                mEditXx_Visible(mEdit_x3) = True
                mEditX_Visible(mEdit_ShowCards) = True
            End If
        End If

    End Sub
    Private Sub DisableEditConnect()
        ' The HheldMode group (x6) is cleared here as well, so a Connect reset also removes it.
        If mEditXx_Visible(mEdit_x1) Then
            mEditXx_Visible(mEdit_x1) = False
            mEditX_Visible(mEdit_Connect) = False
        End If
        If mEditXx_Visible(mEdit_x6) Then
            mEditXx_Visible(mEdit_x6) = False
            mEditX_Visible(mEdit_HheldMode) = False
        End If
    End Sub


    Private Sub DisableEditPrintForm()
        If mEditXx_Visible(mEdit_x2) Then
            mEditXx_Visible(mEdit_x2) = False
            mEditX_Visible(mEdit_PrintForm) = False
        End If
    End Sub

    Private Sub DisableEditShowCards()
        If mEditXx_Visible(mEdit_x3) Then
            mEditXx_Visible(mEdit_x3) = False
            mEditX_Visible(mEdit_ShowCards) = False
        End If
    End Sub

    Private Sub DisableEditWriteRead()
        If mEditXx_Visible(mEdit_x4) Then
            mEditXx_Visible(mEdit_x4) = False
            mEditX_Visible(mEdit_WriteData) = False
            mEditX_Visible(mEdit_ReadEvents) = False
        End If
    End Sub

    Private Sub DisableEditGroupMembers()
        If mEditXx_Visible(mEdit_x5) Then
            mEditXx_Visible(mEdit_x5) = False
            mEditX_Visible(mEdit_GroupMembers) = False
        End If
    End Sub

    Private Sub DisableEditPrintCSV()
        If mEditXx_Visible(mEdit_x7) Then
            mEditXx_Visible(mEdit_x7) = False
            mEditX_Visible(mEdit_PrintCSV) = False
        End If
    End Sub

    ''' <summary>
    ''' Hides every group that EnableEditDomcom can turn on. Each helper acts only when its group
    ''' flag is set.
    ''' </summary>
    Private Sub DisableEditExtended()
        DisableEditConnect()
        DisableEditPrintForm()
        DisableEditPrintCSV()
        DisableEditShowCards()
        DisableEditWriteRead()
        DisableEditGroupMembers()
    End Sub

#End Region
    ''' <summary>
    ''' Returns a comma-separated list of device numbers, or "-1" when loading fails or no items are
    ''' found. The key suffix X0 selects offline devices and X1 online ones.
    ''' </summary>
    Private Function SelectDevicesFromLvX(ByVal GetOffline As Boolean) As String
        Dim DevList As String = ""
        Dim KeyParent As String
        Dim reply As Boolean
        Dim DevNr As String

        If GetOffline Then
            KeyParent = "tvlv-geraet_X0"
        Else
            KeyParent = "tvlv-geraet_X1"
        End If

        reply = Get_OnOrOfflineDevicesShort_lv1(KeyParent, GetOffline, lvX)
        If Not reply Then
            SelectDevicesFromLvX = "-1"
            Exit Function
        End If

        Dim i As Integer
        For i = 0 To (lvX.ListItems.Count - 1)
            ' The number is the last "_" segment of the item name. For example, names "a_b_5" and
            ' "c_7" yield "5,7".
            Dim arr1() As String = Split(lvX.ListItems(i).Name, "_", -1, CompareMethod.Text)
            DevNr = arr1(UBound(arr1))

            If DevList = "" Then
                DevList = DevNr
            Else
                DevList = DevList & "," & DevNr
            End If

        Next i

        If DevList = "" Then
            SelectDevicesFromLvX = "-1"
            Exit Function
        End If

        SelectDevicesFromLvX = DevList
    End Function
    Private Sub Show_Els5Logo()
        UnExpand_tv1()
        ' Runs only when the logo is hidden, so repeated calls do nothing. lv2 and the logo are
        ' both shown only when lv2_Ok or lv2_Maximized is set.
        If Not picELS.Visible Then
            lblTitle.Text = ""
            CType(lv2, System.Windows.Forms.Control).Visible = (lv2_Ok Or lv2_Maximized)
            ' Clearing the title also resets edit mode and stores the previous tag and title in
            ' lvTagBefore/lvTitleBefore.
            lv2_ClearTitle(True)
            lv2.ColumnHeaders.Clear()
            ' Key_nothing makes EnableEditDomcom exit at once for this list.
            CType(lv2, System.Windows.Forms.Control).Tag = "Key_nothing"
            Me.sb2.Items(0).Text = ""
            picELS.Visible = (lv2_Ok Or lv2_Maximized)
            Me.HelpContextID = 0
            DoEditModeNone()
            pause(100)
        End If
    End Sub


    ''' <summary>
    ''' Builds lblTitle from the selected item texts and sets SelectedKey and SelectedKeyMultiSel.
    ''' </summary>
    Public Sub lv2_RefreshTitle()
        Dim mText As String
        Dim i As Integer
        Dim j As Integer
        Dim lvItem As System.Windows.Forms.ListViewItem
        If picELS.Visible Then
            lblTitle_TextChanged(Me, New System.EventArgs())
        End If

        mText = ""
        ' Item 1 sets the text and key. Items 2–4 are appended, and SelectedKey becomes
        ' "multiselect". Item 5 adds ", ....." and a sixth ends the loop. Six items A–F give "A,
        ' B, C, D, .....".
        For i = 0 To lv2.SelectCount - 1
            lvItem = CType(lv2, System.Windows.Forms.ListView).SelectedItems(i)
            j = j + 1
            Select Case j
                Case 1
                    mText = Trim(lvItem.Text)
                    SelectedKey = lvItem.Name
                Case 2, 3, 4
                    SelectedKey = "multiselect"
                    ' Stamm lists separate names with " | ", while all other lists use ", ".
                    Select Case CStr(CType(lv2, System.Windows.Forms.Control).Tag)
                        Case "Key_Stamms", "Key_SelStamms"
                            mText = mText & " | " & Trim(lvItem.Text)
                        Case Else
                            mText = mText & ", " & Trim(lvItem.Text)
                    End Select
                Case 5
                    mText = mText & ", ....."
                Case Else
                    Exit For
            End Select
        Next i
        SelectedKeyMultiSel = "" 'normally no multiselection
        ' With more than one selected item, lv2.SelectedItem's name is kept separately from
        ' SelectedKey, which then reads "multiselect".
        If j > 1 Then
            lvItem = lv2.SelectedItem
            If Not lvItem Is Nothing Then
                SelectedKeyMultiSel = lvItem.Name
            End If
        End If

        ' With no selection text, the title falls back to Last_EditTitle and SelectedKey is
        ' cleared.
        If mText = "" Then
            lblTitle.Text = Last_EditTitle
            SelectedKey = ""
            Exit Sub
        End If

        lblTitle.Text = mText
        lvItem = Nothing
    End Sub
    ''' <summary>
    ''' Clears the selection in both lists and restores the saved edit title. New mode is entered
    ''' only on request.
    ''' </summary>
    Public Sub lv12_Unselect(Optional ByVal SetEditModeNew As Boolean = False)
        lv1.UnSelectAll()
        lv2.UnSelectAll()
        lblTitle.Text = Last_EditTitle
        SelectedKey = ""
        If SetEditModeNew Then
            DoEditModeNew()
        End If
    End Sub

    ''' <summary>
    ''' Hold lv2's tag and title as they were before the last lv2_ClearTitle call.
    ''' </summary>
    Private lvTagBefore, lvTitleBefore As String
    Public Sub lv2_ClearTitle(Optional ByVal CheckEditMode As Boolean = True)
        lvTagBefore = CStr(CType(lv2, System.Windows.Forms.Control).Tag)
        lvTitleBefore = Last_EditTitle
        ' Items are cleared, and status bar slot 1 reset, only when the list is not already empty.
        If lv2.ListItems.Count > 0 Then
            lv2.Clear(False)
            sb2.Items(1).Text = ""
            sb2.Items(1).Name = "C--1"
        End If
        CType(lv2, System.Windows.Forms.Control).Tag = "Key_nothing"
        Last_EditTitle = ""
        Last_Edit = ""
        SelectedKey = ""
        DoEditModeNone()
        ' With CheckEditMode set, cut/paste is hidden if it was visible, and the cbVonBis combo is
        ' hidden and emptied, with a toolbar refresh.
        If CheckEditMode Then
            If mEditX_Visible(mEdit_EditMode_Cut) Then
                DisableCutAndPaste()
            End If
            If CType(cbVonBis, System.Windows.Forms.Control).Visible Then
                CType(cbVonBis, System.Windows.Forms.Control).Visible = False
                CType(cbVonBis, System.Windows.Forms.ComboBox).Items.Clear()
                tbToolBar.Refresh()
            End If
        End If
        ' When StammtypenSelectX is above 1, the check marks of the first five mStamm_Typen
        ' entries are removed.
        If StammtypenSelectX > 1 Then
            Dim i As Short
            For i = 0 To 4
                mStamm_Typen(i).Checked = False
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Cut and Paste appear only when StammtypenUpdateX is above 1. Paste starts disabled. It is
    ''' enabled only when STAMM1.lstItemCount is nonzero and lstItemIndex differs from Index.
    ''' Toolbar buttons 10 and 12 follow the menu entries.
    ''' </summary>
    Public Sub EnableCutAndPaste(ByVal Index As Integer)
        If StammtypenUpdateX > 1 Then
            mEditX_Visible(mEdit_EditMode_Cut) = True
            mEditX_Visible(mEdit_EditMode_Paste) = True
            mEditX_Enabled(mEdit_EditMode_Paste) = False
            Me.tbToolBar.Items(10).Visible = True
            Me.tbToolBar.Items(12).Visible = True
            Me.tbToolBar.Items(12).Enabled = False
            If STAMM1.lstItemCount <> 0 AndAlso lstItemIndex <> Index Then
                mEditX_Enabled(mEdit_EditMode_Paste) = True
                Me.tbToolBar.Items(12).Enabled = True
            End If
        End If
        ' Places cbVonBis 30 pixels right of toolbar item 27's left edge. This is redone here and
        ' in DisableCutAndPaste because showing or hiding buttons 10 and 12 moves that item.
        CType(cbVonBis, System.Windows.Forms.Control).Left = tbToolBar.Items(27).Bounds.Left + 30
    End Sub
    Private Sub DisableCutAndPaste()
        mEditX_Visible(mEdit_EditMode_Cut) = False
        mEditX_Visible(mEdit_EditMode_Paste) = False
        Me.tbToolBar.Items(10).Visible = False
        Me.tbToolBar.Items(12).Visible = False
        CType(cbVonBis, System.Windows.Forms.Control).Left = tbToolBar.Items(27).Bounds.Left + 30
    End Sub

    ''' <summary>
    ''' Unloads each loaded mandant-dependent form. searchstammF is not unloaded; only its found
    ''' list is cleared.
    ''' </summary>
    Private Sub Unload_Mandant_Forms()
        If stammF_loaded Then My.Forms.stammF.Unload()
        If deviceF_loaded Then My.Forms.deviceF.Unload()
        If userF_loaded Then My.Forms.userF.Unload()
        If handheldF_loaded Then My.Forms.handheldF.Unload()
        If searchstammF_loaded Then My.Forms.searchstammF.ClearFoundList()
        If searchdeviceF_loaded Then My.Forms.searchdeviceF.Unload()
        If gruppeF_loaded Then My.Forms.gruppeF.Unload()
        If journalF_loaded Then My.Forms.journalF.Unload()
        If searchF_loaded Then My.Forms.searchF.Unload()
        If HISTORY1.historyFX_loaded(1) Then
            HISTORY1.historyFX(1).Unload()
        End If
        If HISTORY1.historyFX_loaded(0) Then
            HISTORY1.historyFX(0).Unload()
        End If
        If abteilungF_loaded Then My.Forms.abteilungF.Unload()
        If funktionF_loaded Then My.Forms.funktionF.Unload()
        If zeitauswF_loaded Then My.Forms.zeitauswF.Unload()
    End Sub

    ''' <summary>
    ''' Returns False without changing the caption when Get_Mandant_Desc sets MandantLoginData.
    ''' </summary>
    Private Function Display_MandantInfo(ByVal IsInit As Boolean) As Boolean
        Dim MandantName As String
        Dim mOpUsr As String
        Dim reply As Boolean
        Dim MandantLoginData As Boolean

        MandantName = MANDANT1.Get_Mandant_Desc(mandant.MandantNr, MandantLoginData)
        If MandantLoginData Then
            Display_MandantInfo = False
            Exit Function
        End If

        If IsInit Then
            ' At start-up with mandant 0, a True reply from the user lookup replaces the name with
            ' "<?>".
            If mandant.MandantNr = 0 Then
                mOpUsr = ""
                reply = USER1.SelectUserOtherData_xx5(bediener, mOpUsr, MandantLoginData)
                If reply Then
                    MandantName = "<" & "?" & ">"
                End If
            End If
        End If
        ' The caption is "[name] " followed by the form's Tag text.
        Me.Text = "[" & MandantName & "] " & CStr(Me.Tag)

        ' Below mandant 1 the entry shows its own Tag text, otherwise mFile_SelectMandant's Tag
        ' text. Only a DBA can use it.
        If mandant.MandantNr < 1 Then
            mFile_InsertMandant.Text = CStr(mFile_InsertMandant.Tag)
        Else
            mFile_InsertMandant.Text = CStr(mFile_SelectMandant.Tag)
        End If
        mFile_InsertMandant.Enabled = UserIsDBA
        Display_MandantInfo = True
    End Function

    Private Sub Display_LineAndAufenthalt()
        ' Does nothing unless ELSLINE_ONLINE2 is set. With MANDANTEN_VERSION, the
        ' mandant-dependent entries also require ShowMandant.
        If Not ELSLINE_ONLINE2 Then Exit Sub
        Dim mymandant As Boolean = True
        If MANDANTEN_VERSION Then mymandant = ShowMandant

        ' On an SQL client the line menu is hidden, and event export is offered only on an SQL
        ' server. Entries backed by helper programs are shown only when that executable exists in
        ' AppDir.
        If SQLCLIENT Then
            mLine.Visible = False
            mLineStartVisible = False
            If SQLSERVER Then
                mDomCom_EvtExport.Visible = (mymandant And _
                                             FileExists(AppDir & _
                                                        "evt5-export.exe", False))
                mDomCom_EvtExport.Enabled = UserIsDBA
            Else
                mDomCom_EvtExport.Visible = False
            End If

        Else
            mLine.Visible = mymandant
            mLineStartVisible = (mymandant And (LINE1.MultiLine Or FileExists(AppDir & _
                                                                      "els5line.exe", False)))
            mDomCom_EvtExport.Visible = (mymandant And _
                                         FileExists(AppDir & _
                                                    "evt5-export.exe", False))
            mDomCom_EvtExport.Enabled = UserIsDBA
        End If
        mLine_Start.Visible = mLineStartVisible
        mStamm_KomGeh.Visible = (mymandant And FileExists(AppDir & "els5-komgeh.exe", False))
        mStamm_Aufenthalt.Visible = (mymandant And FileExists(AppDir & "els5-aufenthalt.exe", False))
        mStamm_TempRechte.Visible = FileExists(AppDir & "els5-temprechte.exe", False)
        ' mStamm_x2 is shown when at least one of the three entries above is visible.
        mStamm_x2.Visible = (mStamm_Aufenthalt.Visible Or mStamm_KomGeh.Visible Or _
                             mStamm_TempRechte.Visible)

        mStamm_Aufenthalt.Enabled = (USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL)
        mStamm_KomGeh.Enabled = mStamm_Aufenthalt.Enabled

        mDomCom_Alarm.Visible = (mymandant And FileExists(AppDir & "els5-alarm.exe", False))
        mDomCom_x6.Visible = mDomCom_Alarm.Visible
        mDomCom_Alarm.Enabled = (USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL)

        ' The port entry text gets LG(11) appended unless the line start is visible and
        ' LINE1.MultiLine is off.
        If mLineStartVisible And Not LINE1.MultiLine Then
            mDomCom_SetPort.Text = CStr(mDomCom_SetPort.Tag)
        Else
            mDomCom_SetPort.Text = CStr(mDomCom_SetPort.Tag) & " " & LG(11)
        End If
        mLine_Stop.Enabled = UserIsDBA
    End Sub

    ''' <summary>
    ''' Reads bit values of the user's right for ZGIndex: 2 enables New, 4 enables Edit and 8
    ''' enables Delete. For example, a right of 6 enables New and Edit but not Delete. Refresh is
    ''' enabled whatever the right.
    ''' </summary>
    Public Sub EditModeEnableByAccess(ByVal ZGIndex As Integer)
        Dim xbool As Boolean

        xbool = (USER1.ZUGRIFFSRECHT(ZGIndex) And _
               2) = 2
        mEditX_Enabled(mEdit_EditMode_New) = xbool
        Me.tbToolBar.Items(8).Enabled = xbool

        xbool = (USER1.ZUGRIFFSRECHT(ZGIndex) And _
                                 4) = 4
        mEditX_Enabled(mEdit_EditMode_Edit) = xbool
        Me.tbToolBar.Items(9).Enabled = xbool


        xbool = (USER1.ZUGRIFFSRECHT(ZGIndex) And _
                                 8) = 8
        mEditX_Enabled(mEdit_EditMode_Delete) = xbool
        Me.tbToolBar.Items(13).Enabled = xbool

        Me.mView_Refresh.Enabled = True
        Me.tbToolBar.Items(20).Enabled = True
    End Sub
    ''' <summary>
    ''' With OnlyNewIsOk set, only New and Refresh follow xbool. All other entries and their toolbar
    ''' buttons are disabled.
    ''' </summary>
    Private Sub EditModeEnable(ByVal xbool As Boolean, ByVal OnlyNewIsOk As Boolean)
        'needs user right and not OnlyNewIsOk
        mEditX_Enabled(mEdit_EditMode_New) = xbool
        Me.tbToolBar.Items(8).Enabled = xbool
        mEditX_Enabled(mEdit_EditMode_Edit) = xbool And Not OnlyNewIsOk
        Me.tbToolBar.Items(9).Enabled = xbool And Not OnlyNewIsOk
        mEditX_Enabled(mEdit_EditMode_Cut) = xbool And Not OnlyNewIsOk
        Me.tbToolBar.Items(10).Enabled = xbool And Not OnlyNewIsOk
        mEditX_Enabled(mEdit_EditMode_Copy) = xbool And Not OnlyNewIsOk
        Me.tbToolBar.Items(11).Enabled = xbool And Not OnlyNewIsOk
        Dim mItemsFound As Boolean = False
        ' Paste also needs stored items (STAMM1.lstItemCount not 0) taken from a Stamm type other
        ' than STAMM1.xUsedStammTypNr.
        If xbool And Not OnlyNewIsOk Then
            If STAMM1.lstItemCount <> 0 Then
                If lstItemIndex <> STAMM1.xUsedStammTypNr Then
                    mItemsFound = True
                End If
            End If
        End If
        mEditX_Enabled(mEdit_EditMode_Paste) = mItemsFound And xbool And _
                           Not OnlyNewIsOk
        Me.tbToolBar.Items(12).Enabled = mItemsFound And xbool And Not OnlyNewIsOk
        mEditX_Enabled(mEdit_EditMode_Delete) = xbool And Not OnlyNewIsOk
        Me.tbToolBar.Items(13).Enabled = xbool And Not OnlyNewIsOk
        Me.mView_Refresh.Enabled = xbool
        Me.tbToolBar.Items(20).Enabled = xbool
    End Sub
End Class
