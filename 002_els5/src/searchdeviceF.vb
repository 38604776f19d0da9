' Lets the user find a device in the quadalin.Devices table, either by matching typed text against
' one or more chosen fields or by identifying a physical device over an RF broadcast or an IR
' dongle, and then passes the chosen device number to Search_Device. Load must run first: it fills
' lstSearch with ItemData codes 1 to 6 that SearchDevices maps to SQL columns, and it adds list
' columns in the same order and under the same flags that SearchDevices uses when writing
' sub-items. UnloadMode records how the form is closing; a user close starts UnloadTimer, whose
' tick calls Unload outside FormClosing. Resizing is debounced through ResizeTimer and Timer1.
' With Option Compare Text, comparisons such as s = SearchAll ignore case.
Option Compare Text
#Region "Imports"
Imports System.Drawing.Color
Imports System.Windows.Forms.ListViewItem

Imports cyvilor
Imports els5.CONSTS
Imports els5.ELS5_FCT
Imports els5.ELS_5
Imports els5.DOMCOM1
Imports els5.DATABASE

#End Region

Friend Class searchdeviceF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Started by StartUnloadTimer when the user closes the form; its tick calls Unload, so the
    ''' cleanup runs after FormClosing has returned.
    ''' </summary>
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    Private f1 As findlvF

    Private FormSet As FormSettingsType
    ''' <summary>
    ''' Set once in Load; SearchDevices treats search text equal to this value as empty, and the
    ''' keypress handler clears it from the box when typing starts.
    ''' </summary>
    Private SearchAll As String          'alle geladenen/erkannten
    ''' <summary>
    ''' Holds ulLoading during Load, ulUser once Shown has run, ulOk or ulCancel after the buttons,
    ''' and ulUnload once unloading has begun; FormClosing starts the unload timer only while it is
    ''' still ulUser.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private FormMousePtr As Integer
    ''' <summary>
    ''' True during Load so the first Resize is ignored, and true while Timer1 enforces the minimum
    ''' size so that change does not re-arm the debounce.
    ''' </summary>
    Private DisableResize As Boolean
    ''' <summary>
    ''' DisplayIPData and DisplayKoerper are decided once in Load and decide both the search entries
    ''' offered and the columns added and filled, so they must not change after Load.
    ''' </summary>
    Private DisplayIPData As Boolean
    Private DisplayKoerper As Boolean
    ''' <summary>
    ''' Cleared in Shown and set only when an RF or IR lookup ends with a successful Search_Device.
    ''' </summary>
    Private SearchedByRFOrIR As Boolean

    Public ReadOnly Property DeviceSearchedByRFOrIR() As Boolean
        Get
            Return SearchedByRFOrIR
        End Get
    End Property

    ''' <summary>
    ''' Maps numeric pointer codes to cursors: 0 is the default cursor, 11 the wait cursor and 13
    ''' the app-starting cursor; any other value raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal new_val As Integer)
            FormMousePtr = new_val
            Select Case FormMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns True when DEVICE1.DeviceTypExists reports at least one device of the listed type
    ''' codes; Load uses it to offer the DX_C2 search entry and column.
    ''' </summary>
    Private Function KpDevicesExists() As Boolean
        Dim DoOpen As Boolean
        Dim s As Boolean

        s = DEVICE1.DeviceTypExists(AddHk("11") & "," & AddHk("0A") & "," & AddHk("0B") & _
                                    ",'40','41','42','47','48','28','49','4B','4D','4F', '28', '29'" & _
                                    ",'50','53','58','5C'", DoOpen)
        KpDevicesExists = s
    End Function

    ''' <summary>
    ''' Counts devices with a non-null, non-empty TCP_HostAdresse; when Get_Count reports no
    ''' database, the function keeps its default of False.
    ''' </summary>
    Private Function IPDevicesExists() As Boolean
        Dim Where_Clause As String
        Dim Z As Integer
        Dim NoDB As Boolean

        Where_Clause = "where (TCP_HostAdresse is not null) and (TCP_HostAdresse <> '')"
        Z = ELS_5.Get_Count("quadalin.Devices", Where_Clause, 0, NoDB)
        If Not NoDB Then IPDevicesExists = (Z > 0)

    End Function

    ''' <summary>
    ''' Shared state for ResizeTimer: the tick when the delay was armed and its length in
    ''' milliseconds.
    ''' </summary>
    Private ResizeStartTick, ResizeMsec As Integer

    ''' <summary>
    ''' Mode 1 arms the delay; mode 2 returns True once msec have passed, or when the tick counter
    ''' has fallen below the start value. Example: armed at tick 1000 with 50, a check at 1030
    ''' returns False and a check at 1050 returns True. Any other mode returns False.
    ''' </summary>
    Private Function ResizeTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim Z As Integer
        Select Case mode
            Case 1
                ResizeStartTick = Get_TickCount()
                ResizeMsec = msec
            Case 2
                Z = Get_TickCount()
                ' The first test treats a counter that has wrapped below the start tick as expired
                ' rather than waiting forever.
                If (ResizeStartTick > Z) OrElse ((Z - ResizeStartTick) >= ResizeMsec) Then
                    ResizeMsec = 0
                    ResizeTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Builds a WHERE clause from the selected search entries, reads the matching rows into ary and
    ''' refills lvFound; returns True only after the list is filled, and False when there is no
    ''' database or the read fails.
    ''' </summary>
    Private Function SearchDevices(ByVal s As String) As Boolean
        Dim ary(,) As String
        Dim ary_col_cnt As Integer
        Dim ary_max As Integer
        Dim Num As Integer
        Dim ErrMessage As Boolean
        Dim i As Integer
        Dim SQL_Select As String
        Dim NewItem As System.Windows.Forms.ListViewItem

        Dim Temp As Integer
        Dim IconIdx As Integer
        Dim ColumnIdx As Integer

        Dim NoDB As Boolean
        Dim ListIdx As Integer
        Dim Lst As ctrl_lst
        Dim DeviceNr As String
        Dim SQL_From As String
        Dim SQL_Where As String
        Dim SQL_Order_By As String
        Dim WhereFirst As Boolean
        Dim Z As Integer
        Dim FieldCnt As Integer

        Dim P As Integer
        Dim TypeV As String
        Dim SV As String
        Dim tStatus As String

        lblFound.Text = ""
        ' Because of Option Compare Text this match ignores case, so the "all" text in any case
        ' becomes an empty search pattern.
        If (s = SearchAll) Then s = ""
        SQL_From = "quadalin.Devices"

        ' The row count of the whole table sizes the array, and the later filter can only return
        ' fewer rows.
        ary_max = ELS_5.Get_Count(SQL_From, "", 1, NoDB)
        If NoDB Then Exit Function

        ary_col_cnt = 9
        SQL_Select = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,DX_C2,TCP_HostAdresse,MandantNr,Status"
        ' The base filter substitutes "FF" into the # placeholder, so that device type is never
        ' listed.
        SQL_Where = using1S("where DeviceTyp not in ('#')", "FF")
        WhereFirst = True
        Lst = Me.lstSearch
        ' The first selected entry opens " and (" and each later one adds " or ". Selecting two
        ' fields with text "AB" gives "... and ( upper(Beschreibung) like <pattern> or
        ' upper(LeserNr) like <pattern>)".
        For ListIdx = 0 To (Lst.Items.Count - 1)
            If Lst.GetSelected(ListIdx) Then
                If WhereFirst Then
                    WhereFirst = False
                    SQL_Where &= " and ("
                Else
                    SQL_Where &= " or "
                End If
                ' These are the ItemData codes set in Load: 1 description, 2 reader, 3 DX_C2, 4
                ' serial number, 5 device number, 6 host address.
                Temp = Lst.ItemData(ListIdx)
                SV = s
                Select Case Temp
                    Case 1
                        SQL_Where &= " upper(Beschreibung) like "
                    Case 2
                        SQL_Where &= " upper(LeserNr) like "
                    Case 3
                        SQL_Where &= " upper(DX_C2) like "
                    Case 4      'Serial-NR (only DBA)
                        ' Text that contains a dot is read as type.serial. On MSSQL and the third
                        ' branch the two columns are joined in SQL; on Firebird the text is split
                        ' at the first dot, so "AB.123" gives a type pattern from "AB" and SV =
                        ' "123".
                        P = InStr(1, s, ".")
                        If (P > 0) Then
                            If USE_MSSQL Then
                                SQL_Where &= " convert(varchar(11),DeviceTyp + '.' + DeviceSerienNr) like "
                            ElseIf USE_FBSQL Then
                                TypeV = SQLAppendWildCard(Mid$(s, 1, P - 1))
                                SV = Mid$(s, P + 1)
                                ' In the Firebird case the type pattern is inserted here, and only
                                ' the serial part SV is appended by the shared line below.
                                SQL_Where &= using1S(" DeviceTyp like # and DeviceSerienNr like ", TypeV)
                            Else
                                SQL_Where &= " STRING(DeviceTyp,'.',DeviceSerienNr) like "
                            End If
                        Else
                            SQL_Where &= " DeviceSerienNr like "
                        End If
                    Case 5     'DeviceNr (only DBA)
                        If (USE_MSSQL Or USE_FBSQL) Then
                            SQL_Where &= " DeviceNr like "
                        Else
                            SQL_Where &= " STRING(DeviceNr) like "
                        End If
                    Case 6    'IP_Adresse (only DBA)
                        SQL_Where &= " upper(TCP_HostAdresse) like "
                End Select
                ' Every branch ends in "like ", so the pattern is appended once here; SV equals s
                ' except in the Firebird dotted case.
                SQL_Where &= SQLAppendWildCard(UCase$(SV))
            End If
        Next ListIdx
        Lst = Nothing
        ' The bracket is closed only if one was opened; when no entry is selected, only the base
        ' filter applies.
        If Not WhereFirst Then SQL_Where &= ")"

        SQL_Order_By = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        ' Rows 1 to Num are filled, and columns 1 to 9 follow the SQL_Select order: 1 DeviceNr, 2
        ' DeviceTyp, 3 DeviceSerienNr, 4 LeserNr, 5 Beschreibung, 6 DX_C2, 7 TCP_HostAdresse, 8
        ' MandantNr, 9 Status.
        ReDim ary(ary_max, ary_col_cnt)
        CheckMandant = True
        If Not ReadXRowsXFields(SQL_From, SQL_Select, SQL_Where, SQL_Order_By, ary_col_cnt, ary_max, ary, 100, Num, ErrMessage, 0, 0) Then
            Erase ary
            Exit Function
        End If

        lvFound.Clear(False)

        For i = 1 To Num
            ' The item key is "D-" plus the device number; cmdOk and the double-click take Mid$
            ' from position 3 to get it back, so "D-17" gives 17.
            DeviceNr = ("D-" & ary(i, 1))
            IconIdx = ELS_5.IconIdx_Device(ary(i, 2), valI(ary(i, 1), False))
            NewItem = lvFound.ListItems.Add(DeviceNr, ary(i, 5), IconIdx)      'beschreibung
            ' Devices whose MandantNr is "0" are drawn in QBColor(1).
            If (ary(i, 8) = "0") Then NewItem.ForeColor = ColorTranslator.FromOle(QBColor(1))

            ' ColumnIdx advances only for columns that are shown, matching the headers Load added.
            ' Example: for a non-DBA user with only IP data shown, DeviceNr goes to 1, LeserNr to
            ' 2 and the host address to 3.
            ColumnIdx = 1
            FieldCnt = NewItem.Index
            lvFound.xSubItems(FieldCnt, ColumnIdx) = ary(i, 1)       'DeviceNr
            If ELS_5.UserIsDBA Then
                ColumnIdx = ColumnIdx + 1
                lvFound.xSubItems(FieldCnt, ColumnIdx) = ary(i, 2) & "." & ary(i, 3)       'Type.Identifikation
            End If
            ColumnIdx = ColumnIdx + 1
            lvFound.xSubItems(FieldCnt, ColumnIdx) = ELS_5.strSpaceS(ary(i, 4), DEVICE1.LeserNrLen)       'LeserNr
            If DisplayKoerper Then
                ColumnIdx = ColumnIdx + 1
                lvFound.xSubItems(FieldCnt, ColumnIdx) = ary(i, 6)      'DX-Data
            End If
            If DisplayIPData Then
                ColumnIdx = ColumnIdx + 1
                lvFound.xSubItems(FieldCnt, ColumnIdx) = ary(i, 7)    'TCP_Hostadresse
            End If

            ' Two online columns are prefilled with dots; Set_DevStat gets the first of them
            ' (ColumnIdx - 1), and only for online-capable devices whose Status is "1".
            If ELS_5.ELSLINE_ONLINE2 Then
                ColumnIdx = ColumnIdx + 1
                lvFound.xSubItems(FieldCnt, ColumnIdx) = ".........."     'Online_Data
                ColumnIdx = ColumnIdx + 1
                lvFound.xSubItems(FieldCnt, ColumnIdx) = ".........."
                Z = valI(ary(i, 1), False)

                If ONLINE.Device_IsOnline2Device(ary(i, 2), Z, False) Then
                    If ary(i, 9) = "1" Then
                        tStatus = ONLINE.Get_OnlineStat(Z, NoDB)    'online_data einlesen
                        DEVICE1.Set_DevStat(ary(i, 2), Z, tStatus, NewItem, ColumnIdx - 1)
                    End If
                End If
            End If
            If ELS_5.ShowMandant Then
                ColumnIdx = ColumnIdx + 1
                lvFound.xSubItems(FieldCnt, ColumnIdx) = ary(i, 8)       'MandantNr
            End If
        Next

        Erase ary
        ' An empty box gets the "all" text back, and the whole text is selected so the next
        ' keystroke replaces it.
        If (Me.txtSearch.Text = "") Then Me.txtSearch.Text = SearchAll
        txtSearch.SelStart = 0
        txtSearch.SelLength = Len(Me.txtSearch.Text)

        lblFound.Text = using1I(LG(579), lvFound.ListItems.Count)
        SearchDevices = True
    End Function

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = UnloadModeEnum.ulCancel
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' Focus errors are ignored; DoEvents lets the focus change be processed before
        ' Search_Device runs.
        On Error Resume Next
        xSetFocus(els5F.tv1, False)
        System.Windows.Forms.Application.DoEvents()

        ' When no item is selected or Search_Device raises an error, control goes to L1 and exits
        ' without setting OK, so the dialog stays open.
        On Error GoTo L1
        Search_Device(valI(Mid$(lvFound.SelectedItem.Name, 3), False), False)
        Me.Tag = "ok"
        UnloadMode = UnloadModeEnum.ulOk
        DialogResult = System.Windows.Forms.DialogResult.OK

L0:     Exit Sub
L1:     Resume L0
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim s As String

        s = TS_SESSION_ID & "devices.$$$"
        Print_ListView_lv(Me, lvFound, LG(289), Me.txtSearch.Text, s, False)
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim s As String

        ' All buttons stay disabled during the search so it cannot be started again; OK and Print
        ' come back only when the search found something.
        MousePointer = 11
        xSetFocus(txtSearch, False)
        cmdSearch.Enabled = False
        cmdOk.Enabled = False
        cmdPrint.Enabled = False
        cmdEsc.Enabled = False

        ' The text checked by CheckSql is written back, so the box shows exactly what was
        ' searched.
        s = CheckSql(txtSearch.Text, True)
        txtSearch.Text = s
        SearchDevices(s)

        cmdEsc.Enabled = True
        cmdOk.Enabled = (lvFound.Count > 0)
        cmdPrint.Enabled = cmdOk.Enabled
        cmdSearch.Enabled = True
        MousePointer = 0
    End Sub

    Private Sub searchdeviceF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData carries the modifiers in its high word, so dividing by &H10000 gives Shift 1,
        ' Ctrl 2 and Alt 4; mask 7 being zero means no modifier, and key 112 is F1.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If (Shift And 7) = 0 Then
            Select Case KeyCode
                Case 112
                    els5F.ShowHelpContextID(6710)
            End Select
        End If
    End Sub

    Private Sub searchdeviceF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

        Me.Text = ELS_5.ELS5_INFO & ELS_5.LG(1032)
        Me.Refresh()

        ' Tag starts as "cancel" and becomes "ok" only after a successful OK, RF or IR selection.
        Me.Tag = "cancel"
        DisableResize = False
        SearchedByRFOrIR = False
        ' When the list already holds a selection, focus goes to that item after a short pause;
        ' otherwise it goes to the search box.
        If (lvFound.SelectCount > 0) Then
            pause(300)
            xSetFocused(lvFound.SelectedItems(0), True)
        Else
            xSetFocus(txtSearch, False)
        End If
        ' From here on, a close by the user counts as ulUser and schedules the unload timer.
        UnloadMode = UnloadModeEnum.ulUser


    End Sub

    Private Sub searchdeviceF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim ImgIdx As Integer
        Dim NoDB As Boolean
        Dim s, sLeser As String
        Dim SearchLst As ctrl_lst
        Dim FindColHdr As ctrl_lv
        Dim tStatus As String, tWidth As Integer

        ' searchdeviceF_loaded keeps this setup from running twice; Disposed clears it.
        If Not searchdeviceF_loaded Then
            searchdeviceF_loaded = True
            UnloadMode = UnloadModeEnum.ulLoading

            DisableResize = True   'erstes Resize-Event nicht abarbeiten !
            SearchAll = LG(717)            'alle
            CenterToParent()

            DisplayIPData = IPDevicesExists()
            DisplayKoerper = KpDevicesExists()

            ' The first edition flag that is set picks the large icon; the last branch is the
            ' default.
            If V10_VERSION Then
                ImgIdx = 24
            ElseIf OEM_VERSION Then
                ImgIdx = 38
            ElseIf BUT_VERSION Then
                ImgIdx = 43
            ElseIf ACM_VERSION Then
                ImgIdx = 57
            ElseIf PRO_VERSION Then
                ImgIdx = 63
            ElseIf XXX_PTG_DEVICES Then
                ImgIdx = 48
            Else
                ImgIdx = 31         'Device
            End If
            pic.Image = els5F.imgLargeIcons.Images.Item(ImgIdx)

            frmSearch.Text = ""
            lblListSearch.Text = LG(581)     'suchen in
            lblTextSearch.Text = LG(582)     'suchen nach
            txtSearch.Text = SearchAll
            lblFound.Text = ""

            ' The order of AddItem decides the display order, while the ItemData code decides the
            ' SQL column in SearchDevices; the serial entry is offered only to a DBA, matching its
            ' column.
            SearchLst = lstSearch
            i = SearchLst.AddItem(LG(255))     'Beschreibung
            SearchLst.ItemData(i) = 1
            i = SearchLst.AddItem(leser)     'Leser
            SearchLst.ItemData(i) = 2
            If DisplayKoerper Then
                If AUSSENSTELLEN Then
                    i = SearchLst.AddItem(Format2(LG(981), LG(817)))   'mit/ohne LeserRL/VR"
                Else
                    i = SearchLst.AddItem(LG(981))     'mit Leser"
                End If
                SearchLst.ItemData(i) = 3
            End If
            If UserIsDBA Then
                i = SearchLst.AddItem(LG(290))     'Serien-NR
                SearchLst.ItemData(i) = 4
            End If
            i = SearchLst.AddItem(LG(204))     'Device-NR 
            SearchLst.ItemData(i) = 5
            If DisplayIPData Then
                i = SearchLst.AddItem(LG(209))     '10BaseT
                SearchLst.ItemData(i) = 6
            End If

            ' The first entry is preselected so a search always has at least one field unless the
            ' user clears it.
            SearchLst.ListIndex = 0
            SearchLst = Nothing

            cmdSearch.Text = LG(42)     'suchen

            FindColHdr = lvFound
            FindColHdr.MultiSelect = False
            FindColHdr.SmallIcons = els5F.imgSmallIcons

            ' The header order must match the sub-item order in SearchDevices: description as item
            ' text, then DeviceNr, serial (DBA only), reader, DX_C2, IP, the two online columns
            ' and Mandant.
            FindColHdr.ColumnHeaders.Add(LG(255), CPixelsX(2100))    'beschreibung
            FindColHdr.ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center)    'DeviceNr
            If UserIsDBA Then
                FindColHdr.ColumnHeaders.Add(LG(290), CPixelsX(1215))    'Serien-NR
            End If
            ' The reader width grows with LeserNrLen: a length of 8 gives 840, so MaxI keeps 1200;
            ' a length of 15 gives 1575.
            FindColHdr.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, DEVICE1.LeserNrLen * 105)), HorizontalAlignment.Center)     'Leser#
            If DisplayKoerper Then
                If AUSSENSTELLEN Then
                    FindColHdr.ColumnHeaders.Add(Format2(LG(981), LG(817)), CPixelsX(1500))    'mit/ohne LeserRL/VR"
                Else
                    FindColHdr.ColumnHeaders.Add(LG(981), CPixelsX(1500))    'mit Leser"
                End If
            End If
            If DisplayIPData Then
                FindColHdr.ColumnHeaders.Add(LG(209), CPixelsX(1380))    'IP_Adresse"
            End If

            If ELS_5.ELSLINE_ONLINE2 Then
                ' When any of these types exist, the second online column gets a longer title and
                ' a width of 95 instead of 75.
                If DEVICE1.DeviceTypExists(AddHk("22") & "," & AddHk("47") _
                                           & "," & AddHk("4B") & "," & AddHk("4F"), NoDB) Then
                    sLeser = LG(1468) & " / " & LG(294) 'ARB/paar
                    tWidth = 95
                Else
                    sLeser = LG(294) 'paar
                    tWidth = 75
                End If

                ' The online column widths are passed directly, not through CPixelsX.
                FindColHdr.ColumnHeaders.Add(LG(293), 75, HorizontalAlignment.Center) ' spr
                FindColHdr.ColumnHeaders.Add(sLeser, tWidth, HorizontalAlignment.Center)
            End If

            If ShowMandant Then
                FindColHdr.ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)    'Mandant-Nr
            End If
            FindColHdr = Nothing

            cmdOk.Text = LG(50)      'Uebernehmen
            cmdPrint.Text = LG(20)     'Drucken
            cmdEsc.Text = LG(10)     'Abbrechen

            ' The two strings are inserted by Format2 into the tooltips of the two IR buttons.
            tStatus = "Protector, Guardian"
            s = "AccessManager (36)"

            ToolTip1.SetToolTip(cmdSearchRFDevice, TTText(LG(720) & " ?" & vbCrLf & " (" & LG(1747) & ")"))
            cmdSearchRFDevice.Visible = True

            ToolTip1.SetToolTip(cmdSearchIRDevice49, TTText(Format2(LG(720) & " ?", tStatus) & vbCrLf & " (" & LG(1177) & ")"))
            cmdSearchIRDevice49.Visible = True

            ToolTip1.SetToolTip(cmdSearchIRDevice36, TTText(Format2(LG(720) & " ?", s) & vbCrLf & " (" & LG(1177) & ")"))
            cmdSearchIRDevice36.Visible = True

            ' Column widths fitted here can be overridden by the saved form and list settings
            ' loaded next.
            lvFound.FitColumnWidth1(1, 2100)
            LoadFormSettings(Me)
            LoadListViewSettings(Me, lvFound)
        End If
    End Sub

    ''' <summary>
    ''' Each resize re-arms the 50 ms delay and starts Timer1 polling every 10 ms, so the layout
    ''' work runs only once resizing pauses.
    ''' </summary>
    Private Sub searchdeviceF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        'nur Eigenschaft "Resizable True"
        If DisableResize Then Exit Sub          'on loading
        ResizeTimer(50, 1)
        With Timer1
            .Interval = 10
            .Enabled = True
        End With
    End Sub

    Private Sub searchdeviceF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close started by the user schedules the delayed unload; settings are saved on
        ' every close.
        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If

        SaveFormSettings(Me)
        SaveListViewSettings(Me, lvFound)
    End Sub

    ''' <summary>
    ''' Setting ulUnload makes the FormClosing raised by Unload's Me.Close skip this path, so the
    ''' timer is not started a second time.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Clears both lists, passes f1 to UnloadNewFindLvF, and closes the form with UnloadMode
    ''' already set to ulUnload.
    ''' </summary>
    Public Sub Unload()
        lstSearch.Clear()
        lvFound.Clear(True)

        UnloadNewFindLvF(f1)
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub searchdeviceF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        ' Clearing the flag lets the next Load run the full setup again.
        searchdeviceF_loaded = False
    End Sub

    Private Sub lvFound_DblClick() Handles lvFound.DblClick

        ' Passes the number from the selected item's key to Search_Device without setting
        ' DialogResult, so the dialog stays open.
        Search_Device(CInt(Mid$(lvFound.SelectedItem.Name, 3)), False)
    End Sub

    Private Sub lvFound_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvFound.xStartFind
        Find_lv(Me, f1, lvFound, FindNext)
        ' Reports back to the raiser through the ByRef argument after Find_lv has run.
        findlvF_loaded = True
    End Sub

    Private Sub txtSearch_KeyPressX(ByRef KeyAscii As Integer) Handles txtSearch.KeyPressX
        ' Enter is swallowed and starts a search; any other key, except Backspace in an empty box,
        ' clears the "all" text and the old results so they never stand beside edited search text.
        If (KeyAscii = System.Windows.Forms.Keys.Enter) Then
            KeyAscii = 0
            cmdSearch_Click(cmdSearch, New System.EventArgs())
        ElseIf (KeyAscii <> System.Windows.Forms.Keys.Back) OrElse (txtSearch.Text <> "") Then
            If (txtSearch.Text = SearchAll) Then txtSearch.Text = ""
            lblFound.Text = ""
            lvFound.Clear(False)
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Dim ResizeOk As Boolean
        ' While SpecialKeyPressed(1) reports true, the delay is re-armed and the tick does nothing
        ' else.
        If SpecialKeyPressed(1) Then
            ResizeTimer(50, 1)
            Exit Sub
        End If
        ' After 50 ms without a resize, polling stops and the minimum size of 546 by 285 is
        ' enforced; DisableResize stops this change from re-arming the delay, and a beep signals
        ' that the size was clamped.
        If ResizeTimer(0, 2) Then
            Timer1.Enabled = False
            DisableResize = True
            If (Me.Width < 546) Then Me.Width = 546 : ResizeOk = True
            If (Me.Height < 285) Then Me.Height = 285 : ResizeOk = True
            DisableResize = False

            If ResizeOk Then BeepZ()
            lvFound.FitColumnWidth0(0, 140)
        End If
    End Sub

    Private Sub cmdSearchRFDevice_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdSearchRFDevice.Click
        ' The static flag stops a second click from entering while DoEvents inside the search is
        ' processing messages.
        Static recursive As Boolean
        Dim DeviceNr As Integer
        Dim SearchOk As Boolean

        If recursive Then Exit Sub
        recursive = True
        MousePointer = 11
        ' The search controls and list are disabled during the lookup and re-enabled after the Try
        ' block, even when an exception was shown.
        frmSearch.Enabled = False
        lvFound.Enabled = False

        Try
            SearchOk = SearchRFDevice(DeviceNr)
            If SearchOk Then
                xSetFocus(els5F.tv1, False)
                DoEvents(False)
                SearchOk = Search_Device(DeviceNr, False)
            End If

        Catch ex As Exception
            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
        End Try
        lvFound.Enabled = True
        frmSearch.Enabled = True
        MousePointer = 0
        recursive = False

        ' The dialog closes with OK only when both the lookup and Search_Device succeeded.
        If SearchOk Then
            SearchedByRFOrIR = True
            Me.Tag = "ok"

            UnloadMode = UnloadModeEnum.ulOk
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Broadcasts to the listed device types, reads the responding type and serial from
    ''' xBroadcastData, checks the reply's destination, then resolves the serial to a DeviceNr in
    ''' the database or by VirtualDeviceExists.
    ''' </summary>
    Private Function SearchRFDevice(ByRef DeviceNr As Integer) As Boolean
        Dim Msg As String
        Dim tSN As String
        Dim dTyp, tSnr As String
        Dim TypList As String
        Dim DoOpen As Boolean
        Dim s, s1 As String

        Msg = StringS("0", 24)
        ' The hyphen-separated type list is extended when any of the further types exist; when
        ' DeviceTypExists reports DoOpen, the function returns False before broadcasting.
        TypList = "26-47-48-28-29"
        If DEVICE1.DeviceTypExists("'50','53','58','5C','62','71'", DoOpen) Then
            TypList &= "-50-53-58-5C-62-71"
        End If
        If DoOpen Then SearchRFDevice = False : Exit Function

        If Not Handle_DeviceBroadcast2(TypList, "FFFFFFFF", Msg, True) Then Exit Function

        ' The first two characters are the type and the rest is the serial; "AB12345678" gives
        ' "AB" and "12345678".
        dTyp = Mid$(xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
        tSnr = Mid$(xBroadcastData._02_DEVICE_TYP_SNR, 3)

        ' The reply is accepted only when its destination is "01" followed by "FFFFFFFF" or by
        ' str0(ANLAGEN_NR, 8); otherwise the message shows characters 3 to 10 of the destination
        ' and the lookup stops.
        If (xBroadcastData._00_DEST_TYP_SNR <> "01" & "FFFFFFFF") AndAlso _
                (xBroadcastData._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8)) Then
            s = AddChr34(dTyp & "." & tSnr)
            s = using1S(LG(1602), s) & vbCrLf
            s &= using1S(LG(1603), Mid$(xBroadcastData._00_DEST_TYP_SNR, 3, 8))
            MsgBox1(s, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If


        tSN = "DeviceNr"
        ' Type "26" matches any of four types with that serial; every other type must match
        ' exactly.
        If (dTyp = "26") Then
            TypList = "'26','2D','2E','2F'"
            s = using2S("where (DeviceTyp in (#)) and (DeviceSerienNr='#')", TypList, SqlTextLiteral(tSnr))
        Else
            s = using2S("where (DeviceTyp='#') and (DeviceSerienNr='#')", SqlTextLiteral(dTyp), SqlTextLiteral(tSnr))
        End If

        ' When Devices has no such row, VirtualDeviceExists may supply DeviceNr; when it cannot, a
        ' message names the device and the result stays False.
        s1 = Get_Field("quadalin.Devices", tSN, s, DoOpen, False)
        If Not DoOpen Then
            If (s1 = "") Then       'in Devices nicht vorh.
                If Not VirtualDeviceExists(dTyp, tSnr, DeviceNr, DoOpen) Then
                    MsgBox1(using1S(LG(165), dTyp & "." & tSnr), MsgBoxStyle.Exclamation, "")
                    Exit Function
                End If
                s1 = CStr(DeviceNr)
            End If
            ' The function returns True only when the database was open; DeviceNr holds the number
            ' parsed by valI.
            DeviceNr = valI(s1, False)
            SearchRFDevice = True
        End If
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal: "O'B" becomes
    ''' "O''B"; Nothing gives "".
    ''' </summary>
    Private Shared Function SqlTextLiteral(ByVal v As String) As String
        If v Is Nothing Then Return ""
        Return v.Replace("'", "''")
    End Function

    Private Sub cmdSearchIRDevice36_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdSearchIRDevice36.Click
        cmdSearchIRDevice_ClickX("36")
    End Sub

    Private Sub cmdSearchIRDevice49_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdSearchIRDevice49.Click
        cmdSearchIRDevice_ClickX("49")
    End Sub

    ''' <summary>
    ''' Shared by both IR buttons, which pass the device type "36" or "49"; it uses the same guard,
    ''' control locking and success handling as the RF button.
    ''' </summary>
    Private Sub cmdSearchIRDevice_ClickX(ByVal dTyp2 As String)
        Static recursive As Boolean
        Dim DeviceNr As Integer
        Dim SearchOk As Boolean

        If recursive Then Exit Sub
        recursive = True
        MousePointer = 11
        frmSearch.Enabled = False
        lvFound.Enabled = False

        Try
            SearchOk = SearchIRDevice(DeviceNr, dTyp2)
            If SearchOk Then
                xSetFocus(els5F.tv1, False)
                DoEvents(False)
                SearchOk = Search_Device(DeviceNr, False)
            End If

        Catch ex As Exception
            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
        End Try
        lvFound.Enabled = True
        frmSearch.Enabled = True
        MousePointer = 0
        recursive = False

        If SearchOk Then
            SearchedByRFOrIR = True
            Me.Tag = "ok"
            UnloadMode = UnloadModeEnum.ulOk
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Function SearchIRDevice(ByRef DeviceNr As Integer, ByVal dTyp2 As String) As Boolean
        Dim dTyp, tSnr As String
        Dim DoOpen As Boolean
        Dim s, s1, s2 As String
        Dim tOldIR As Integer

        Try
            ' The port is closed before CommPort is changed; xxCOM(1) is used in online mode and
            ' xxCOM(2) otherwise.
            If (xcomm1.PortOpen) Then xcomm1.PortOpen = False
            If ELS_5.ELSLINE_ONLINE2 Then
                xcomm1.CommPort = xxCOM(1)
            Else
                xcomm1.CommPort = xxCOM(2)
            End If
            ' A zero IRDongle2 is set to 1 for this search, and tOldIR lets Finally set it back to
            ' 0.
            If (IRDongle2 = 0) Then
                IRDongle2 = 1
                tOldIR = 1
            End If
            ' The dongle is initialised with "49" for both buttons, and the burst is then sent for
            ' the requested type.
            If Not Init_IR_Dongle("49", False, False) Then Exit Function
            If Not Send_IR_Burst(dTyp2) Then
                MsgBox1(LG(754) & vbCrLf & "(" & LG(1179) & ")", MsgBoxStyle.Exclamation, "")
                Exit Function
            End If

            If DO_DEBUGMODE Then
                DisplayDebug2(StringS("-", 150), System.Drawing.Color.Black, True)
                DisplayDebug("Command: N ..........", True)
            End If

            ' Only type "36" sets the handheld device; the EPROM address and buffer are set and
            ' the serial check disabled before the "N" command is sent.
            If (dTyp2 = "36") Then dalvobex.Set_HandheldDevice(&HFF, -1)
            dalvobex.Set_EpromAddr(5, -1)
            dalvobex.Set_EpromHexBuf("FFFFFFFFFF")
            dalvobex.PRO_DisableSNrCheck = True

            s = ""      'dummy
            Dim Ret As Integer
            Dim Len1 As Integer
            ' Ret = 2 means reply data is read from the receive buffer: it is turned into hex text
            ' and the first four characters are dropped, then Ret is set to 0 so the length check
            ' decides.
            Ret = dalvobex.Send_Command(valHexStrB(dTyp2), -1, "N", -1, 0, 1000, 0, False, False, False, False, True, s)
            If (Ret = 2) Then
                Dim data(10) As Byte
                dalvobex.Get_RecvBuf(10, data)
                s1 = MIFARE1.ByteArrayToHexAscii(data, False)
                s = Mid$(s1, 5)        '5...22
                Ret = 0
            End If

            If DO_DEBUGMODE Then
                DisplayDebug("SendBuf: " & dalvobex.Get_SendBufDebug(), True)
                DisplayDebug("RecvBuf: " & dalvobex.Get_RecvBufDebug(), True)
            End If

            ' The reply must be 18 characters, or 10 for type "36"; its first two characters are
            ' the type and the next eight the serial.
            Len1 = 18           '14/010 (47/36)"
            If (dTyp2 = "36") Then Len1 = 10         '14/010 (47/36)"
            If (Ret <> 0) OrElse (s.Length <> Len1) Then
                MsgBox1(LG(754), MsgBoxStyle.Exclamation, "")
                Exit Function
            End If
            dTyp = Mid$(s, 1, 2)
            tSnr = Mid$(s, 3, 8)
            DisplayDebug(using2S("Device: #.#", dTyp, tSnr), True)

        Catch ex As Exception
            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
            Exit Function
        Finally
            ' Finally restores IRDongle2 even when the function exits early or an exception was
            ' shown.
            If tOldIR Then IRDongle2 = 0
        End Try
        '--------------------------------------------------------

        s2 = "DeviceNr"
        ' The serial is looked up in Devices first; when no row is found, Device_OtherData is
        ' searched with LeserIdx 300 before the device is reported as unknown.
        s = using2S("where (DeviceTyp='#') and (DeviceSerienNr='#')", dTyp, tSnr)

        s1 = Get_Field("quadalin.Devices", s2, s, DoOpen, False)
        If Not DoOpen Then
            If (s1 = "") Then       'in Devices nicht vorh.
                s2 = "DeviceNr"
                s = using2S("where (DeviceTyp='#') and (DeviceSerienNr='#') and (LeserIdx=300)", dTyp, tSnr)
                s1 = Get_Field("quadalin.Device_OtherData", s2, s, DoOpen, False)
                If DoOpen Then Exit Function
                If (s1 = "") Then
                    MsgBox1(using1S(LG(165), dTyp & "." & tSnr), MsgBoxStyle.Exclamation, "")
                    Exit Function
                End If
            End If
            DeviceNr = valI(s1, False)
            SearchIRDevice = True
        End If
    End Function

    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer is disabled first so Unload runs only once.
        UnloadTimer.Enabled = False
        Unload()
    End Sub

End Class
