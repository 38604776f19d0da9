' Dialog for choosing an event search filter: an event group or single event code, a date and time
' range, selected info entries and devices, and the event database to search. Load builds the code
' list, with each code kept or dropped by device-type lookups and global flags. Shown fills the
' date bounds and both lists, and LoadEvtDb repeats that after cbDB or cmdDB switches databases.
' cmdOk_Click checks the range, records selection counts and which bounds changed, and puts "SEL"
' plus the chosen ItemData into Tag; Get_DateSelect and the two count getters hand out the rest.
' UnloadMode tracks the lifecycle: ulLoading mutes the combo handlers, and only a close in ulUser
' mode arms the timer that runs Unload.
Imports cyvilor.TVLV_FCT

Friend Class searchF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves Unload out of the FormClosing event. A user close starts this timer, and its Tick
    ''' disables it and calls Unload once, after the closing event has finished.
    ''' </summary>
    WithEvents UnloadTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Arms the 40 ms one-shot timer and switches UnloadMode to ulUnload. Because of that switch,
    ''' the second FormClosing raised by the Close inside Unload does not start the timer again.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Saves EvtDbPath to the application settings only when a folder has been set, clears both
    ''' list views, and releases both find forms. It resets InitDone so that the next Shown reloads
    ''' the data, and sets ulUnload before Close so that FormClosing does not re-arm the timer.
    ''' </summary>
    Public Sub Unload()
        If EvtDbPath IsNot Nothing Then SaveSetting(AppTitle, "Settings", DB_SERV & searchF_EvtDbPath, EvtDbPath)
        lvEreignisInfo.Clear(True)
        lvEreigInfoDevice.Clear(True)
        UnloadNewFindLvF(f1)
        UnloadNewFindLvF(f2)
        InitDone = False
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

    ''' <summary>
    ''' Suffix of the saved setting name. Unload and Shown both put DB_SERV in front of it, so each
    ''' database server keeps its own last folder.
    ''' </summary>
    Private Const searchF_EvtDbPath As String = "_searchF_EvtDbPath"

    ''' <summary>
    ''' Find forms used by Find_lv: f1 serves lvEreignisInfo and f2 serves lvEreigInfoDevice. Both
    ''' are released in Unload.
    ''' </summary>
    Private f1 As findlvF
    Private f2 As findlvF

    ''' <summary>
    ''' The range the user confirmed, written by ZeitraumCheck during cmdOk_Click and handed out by
    ''' Get_DateSelect. The start always ends in ":00" seconds and the end in ":59", so the last
    ''' chosen minute is included.
    ''' </summary>
    Private xDateTimeVon As String
    Private xDateTimeBis As String

    ''' <summary>
    ''' Folder of the last opened event database. After a dialog pick it ends in a backslash, and it
    ''' becomes the dialog's starting folder the next time.
    ''' </summary>
    Private EvtDbPath As String
    ''' <summary>
    ''' File of the currently connected main database, or "..." for the SQL client and MSSQL setups.
    ''' cmdDB_Click refuses to open this same file as an event database.
    ''' </summary>
    Private ActDbFile As String

    ''' <summary>
    ''' Full bounds of the event table, 19 characters each. Set_MinMaxDatum keeps the first 11
    ''' characters of the min and max values and appends an 8-character time, which fills the fixed
    ''' length exactly.
    ''' </summary>
    Private DateTimeVon As New Compatibility.VB6.FixedLengthString(19)
    Private DateTimeBis As New Compatibility.VB6.FixedLengthString(19)

    ''' <summary>
    ''' Lowest LfdNr in quadalin.Ereignisse. When it is 1, DeviceNrInEreignisse skips its query and
    ''' counts every device as having events.
    ''' </summary>
    Private MinLfdNr As Integer

    ''' <summary>
    ''' Bit flags set in cmdOk_Click: 1 when the start differs from the full-range start, 2 when the
    ''' end differs from the full-range end, and 3 when both differ.
    ''' </summary>
    Private SelectDatum As Integer
    ''' <summary>
    ''' Numbers of selected info rows and device rows from the last OK. A value of 0 means the
    ''' matching "all" box stayed checked.
    ''' </summary>
    Private ErInfoSelCnt As Integer
    Private ErDeviceSelCnt As Integer

    ''' <summary>
    ''' Index of the last group entry at the top of cbEreignisNr. Entries with a higher index are
    ''' single event codes. The value starts at -1 and grows by one for each group entry added in
    ''' Load.
    ''' </summary>
    Private EventGroupIdx As Integer

    ''' <summary>
    ''' Backing value of MousePointer. Any value above 0 marks the form as busy, and cbDB_ClickX and
    ''' cmdDB_Click then refuse to start.
    ''' </summary>
    Private FormMousePtr As Integer

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' When True, EvtDbSearch offers only the .fdb patterns. Shown sets it from USE_FBSQL and from
    ''' whether the saved folder holds evt4.db.
    ''' </summary>
    Private USE_FBSQLEVT As Boolean

    ''' <summary>
    ''' Makes the data loading in Shown run only once per load of the form. Unload clears it.
    ''' </summary>
    Private InitDone As Boolean


#Region "Mouse Pointer"

    ''' <summary>
    ''' Maps pointer codes to cursors: 0 gives the default cursor, 11 the wait cursor, and 13 the
    ''' app-starting cursor. Any other code raises VB error 5, after the value has already been
    ''' stored in FormMousePtr.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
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

#End Region


#Region "CGet"

    ''' <summary>
    ''' Reads the single AnlagenNr value of the connected database into Fields(1,1) and checks it
    ''' against ANLAGEN_NR and ANLAGEN_NR_ALT. An empty value or a match returns True. A mismatch
    ''' shows LG(1345) with the found and expected numbers. In debug mode it only warns and still
    ''' returns True; otherwise it returns False. A failed read returns False without a message.
    ''' </summary>
    Private Function CheckAnlagenNr() As Boolean
        Dim Fields(,) As String
        Dim xFilter, xOrder, xResult As String
        Dim RowCnt As Integer
        Dim DbError As Boolean
        Const xTableName As String = "quadalin.EVT_Config"
        Const RowCntReq As Integer = 1
        Const ColCntReq As Integer = 1
        Dim AnlNr As String
        Dim xAnlagenNr As String
        Dim lpos As Integer
        Dim xKundeSerienNr As String

        ' Bounds 0..1 in each dimension. Rows and columns are read from index 1, so only
        ' Fields(1,1) is used.
        ReDim Fields(RowCntReq, ColCntReq)

        xFilter = ""
        xOrder = ""
        DATABASE.IgnoreRetOpenCursor = -141
        'Rows, Columns, nur 1
        If ReadXRowsXFields(xTableName, "AnlagenNr", xFilter, xOrder, ColCntReq, RowCntReq, Fields, 100, RowCnt, DbError, 0, 0) Then
            ' When DATABASE reports IgnoreOpenCursorDone after the first read, the number is taken
            ' from Kunden_SerienNr in quadalin.ELS_Config instead. If that second read fails, the
            ' function returns False.
            If DATABASE.IgnoreOpenCursorDone Then
                If Not ReadXRowsXFields("quadalin.ELS_Config", "Kunden_SerienNr", xFilter, xOrder, ColCntReq, RowCntReq, Fields, 0, RowCnt, DbError, 0, 0) Then GoTo lblExit
                ' The number is cut from the serial text only when its first "-" sits after
                ' position 7. The part kept is the text before the dash minus its last four
                ' characters. Example: for "12345678-9" the dash is at 9, so Mid takes 9-5 = 4
                ' characters, "1234", and valHexStrI converts them. With no dash, or an earlier
                ' dash, the serial text is compared unchanged.
                lpos = InStr(1, Fields(1, 1), "-", CompareMethod.Text)
                If lpos > 7 Then
                    xKundeSerienNr = Mid(Fields(1, 1), 1, lpos - 5)
                    Fields(1, 1) = valHexStrI(xKundeSerienNr)
                End If
            End If
            AnlNr = Fields(1, 1)
            ' Both reference numbers are compared as text through CStr, so the stored value must
            ' match their plain string form exactly.
            If AnlNr <> "" AndAlso AnlNr <> CStr(ANLAGEN_NR) AndAlso AnlNr <> CStr(ANLAGEN_NR_ALT) Then
                xAnlagenNr = using2S(LG(1345), AnlNr, ANLAGEN_NR)
                If DO_DEBUGMODE Then
                    MsgBox1(xAnlagenNr, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "DEBUGMODE")
                Else
                    MsgBoxDbg(xAnlagenNr, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "")
                    GoTo lblExit
                End If
            End If
            CheckAnlagenNr = True
        End If
lblExit:
        ' Both the pass and the fail paths end here, so the array is released either way.
        Fields = Nothing
    End Function

    ''' <summary>
    ''' Connects to the database named by xevtdb and reloads the date bounds and both lists. The
    ''' date fields, the lists and both buttons are reset first. Any failure jumps to lblCancel,
    ''' where cmdOk stays disabled so an unusable database cannot be confirmed, while cmdEsc is
    ''' re-enabled on every path.
    ''' </summary>
    Private Sub LoadEvtDb(ByVal xevtdb As String)

        Dim DbError As Boolean
        Dim CheckOk As Boolean

        ' Checking option 2 first locks the filter controls during the reload through
        ' optSort_CheckedChanged. It also makes the later check of option 0 a real change, so that
        ' handler fires again and unlocks them; re-checking an already checked button would raise
        ' no event.
        optSort(2).Checked = True

        txtDatumVon.Text = ""
        txtZeitVon.Text = ""
        txtDatumBis.Text = ""
        txtZeitBis.Text = ""

        lvEreignisInfo.Clear(False)
        lvEreigInfoDevice.Clear(False)

        chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Checked

        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        Call pause(100)

        ' Any earlier quadalin connection is closed first, including when the target is DB_START
        ' again.
        If EvtConnected Then EvtDisconnectQuadalin()

        ' DB_START is the current database and needs no new connection. Any other entry is opened
        ' as quadalin and must pass CheckAnlagenNr, otherwise it is disconnected again.
        If xevtdb <> DB_START Then
            If Not EvtConnectAsQuadalin(xevtdb) Then
                EvtDisconnectQuadalin()
                GoTo lblCancel
            End If
            If els5F.Visible Then els5F.Visible = False
            ' This check runs only for a database other than DB_START. A database with another
            ' AnlagenNr is disconnected and left unloaded.
            If Not CheckAnlagenNr() Then
                EvtDisconnectQuadalin()
                GoTo lblCancel
            End If
        End If

        ' The order matters: Set_MinMaxDatum sets MinLfdNr, and DeviceNrInEreignisse reads
        ' MinLfdNr while the device list is built.
        Call Set_MinMaxDatum(DbError)
        If DbError Then GoTo lblCancel
        Call Get_EreignisInfo_lv1(lvEreignisInfo, DbError)
        If DbError Then GoTo lblCancel
        Call Get_EreigInfoDevice_lv1(lvEreigInfoDevice, DbError)
        If DbError Then GoTo lblCancel
        CheckOk = True

lblCancel:
        optSort(0).Checked = True
        cmdOk.Enabled = CheckOk
        cmdEsc.Enabled = True

        ' Focus goes to OK after a successful load and to Esc after a failed one, matching which
        ' buttons are usable.
        If CheckOk Then
            Call xSetFocus(cmdOk, False)
        Else
            Call xSetFocus(cmdEsc, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows the open dialog for an event database. It returns the chosen full path, or "" on
    ''' cancel. On OK it also stores the chosen folder in EvtDbPath. The patterns offered depend on
    ''' USE_FBSQLEVT, ELSLINE_ONLINE2 and USE_FBSQL or XUSE_FBSQL.
    ''' </summary>
    Private Function EvtDbSearch() As String
        Dim xFilter As String
        If USE_FBSQLEVT Then
            If ELSLINE_ONLINE2 Then
                cDlg1Open.Title = LG(1342) & " ..."
                ' The filter text holds two "#" marks and goes to using2S with LG(1343) and
                ' LG(345). These are the same two labels the other branch writes directly before
                ' its patterns.
                xFilter = "# (*evt5.fdb;*els5.fdb)|*evt5.fdb;*els5.fdb|# (*.*)|*.*"
            Else
                cDlg1Open.Title = LG(1341) & " ..."
                xFilter = "# (*els5.fdb)|*els5.fdb|# (*.*)|*.*"
            End If
            cDlg1Open.Filter = using2S(xFilter, LG(1343), LG(345))
        Else
            ' Builds label|pattern pairs joined by "|". Example without ELSLINE_ONLINE2 and
            ' without the FB flags: "<LG(1343)> (*els5.db)|*els5.db|<LG(345)> (*.*)|*.*", which
            ' gives two entries, the database files and all files.
            xFilter = LG(1343)
            If ELSLINE_ONLINE2 Then
                cDlg1Open.Title = LG(1342) & " ..."
                xFilter = xFilter & " (*evt5.db;*els5.db)|*evt5.db;*els5.db|"
                If USE_FBSQL Or XUSE_FBSQL Then
                    xFilter = xFilter & LG(1343)
                    xFilter = xFilter & " (*evt5.fdb;*els5.fdb)|*evt5.fdb;*els5.fdb|"
                End If
            Else
                cDlg1Open.Title = LG(1341) & " ..."
                xFilter = xFilter & " (*els5.db)|*els5.db|"
                If USE_FBSQL Or XUSE_FBSQL Then
                    xFilter = xFilter & LG(1343)
                    xFilter = xFilter & " (*els5.fdb)|*els5.fdb|"
                End If
            End If
            xFilter = xFilter & LG(345)
            xFilter = xFilter & " (*.*)|*.*"
            cDlg1Open.Filter = xFilter
        End If
        ' FilterIndex counts from 1, so 0 is not a valid choice and the first entry is used. A
        ' non-zero index from an earlier call is kept.
        If cDlg1Open.FilterIndex = 0 Then cDlg1Open.FilterIndex = 1
        cDlg1Open.ShowReadOnly = False
        cDlg1Open.CheckFileExists = True
        cDlg1Open.CheckPathExists = True
        cDlg1Open.RestoreDirectory = True
        cDlg1Open.FileName = ""
        ' RestoreDirectory puts the process's current directory back after the dialog closes, so
        ' picking a file elsewhere does not change it.
        cDlg1Open.InitialDirectory = Extract_Pathname(EvtDbPath)

        Dim dlgResult As System.Windows.Forms.DialogResult = cDlg1Open.ShowDialog()
        Call DoEvents(False)
        If dlgResult <> System.Windows.Forms.DialogResult.OK Then
            EvtDbSearch = ""
        Else
            ' Add_BS gives the folder a trailing backslash. Shown relies on that when it appends
            ' "evt4.db" directly.
            EvtDbPath = Add_BS(Extract_Pathname(cDlg1Open.FileName))
            EvtDbSearch = cDlg1Open.FileName
        End If
    End Function

#Region "lfdNr"

    ''' <summary>
    ''' Returns the outcome of the last cmdOk_Click: the SelectDatum bits and the range strings.
    ''' Before any OK these are 0 and unset strings.
    ''' </summary>
    Public Sub Get_DateSelect(ByRef SelectFlag As Integer, ByRef xVon As String, ByRef xBis As String)
        SelectFlag = SelectDatum
        xVon = xDateTimeVon
        xBis = xDateTimeBis
    End Sub

    ''' <summary>
    ''' Returns 0 when "all info entries" was kept. Otherwise it returns the number selected at OK
    ''' time.
    ''' </summary>
    Public Function Get_ErInfoSelectCount() As Integer
        Get_ErInfoSelectCount = ErInfoSelCnt
    End Function

    ''' <summary>
    ''' Same rule as Get_ErInfoSelectCount, but for the device list.
    ''' </summary>
    Public Function Get_ErDeviceSelectCount() As Integer
        Get_ErDeviceSelectCount = ErDeviceSelCnt
    End Function

    ''' <summary>
    ''' DoEnable True, used for option 0, only unlocks the filter controls and leaves their values
    ''' as they are. False, used for options 1 and 2, resets them to the first code entry, the full
    ''' date bounds from 00:00 to 23:59, and all info entries, and then locks them. Only the device
    ''' list stays editable.
    ''' </summary>
    Private Sub Set_LfdNr_Controls(Optional ByVal DoEnable As Boolean = False)
        If DoEnable Then
            cbEreignisNr.Enabled = True
            txtDatumVon.Enabled = True
            txtZeitVon.Enabled = True
            txtDatumBis.Enabled = True
            txtZeitBis.Enabled = True
            chkErInfoAll.Enabled = True
            lvEreignisInfo.Enabled = True
            chkErInfoDevAll.Enabled = True
        Else
            cbEreignisNr.SelectedIndex = 0
            cbEreignisNr.Enabled = False
            ' The first 10 characters of the display form are the date part of the stored
            ' full-range bound.
            txtDatumVon.Text = Mid(DateTimeDbToGr(DateTimeVon.Value), 1, 10)
            txtDatumVon.Enabled = False
            txtZeitVon.Text = "00:00"
            txtZeitVon.Enabled = False
            txtDatumBis.Text = Mid(DateTimeDbToGr(DateTimeBis.Value), 1, 10)
            txtDatumBis.Enabled = False
            txtZeitBis.Text = "23:59"
            txtZeitBis.Enabled = False
            chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Checked
            chkErInfoAll.Enabled = False
            lvEreignisInfo.UnSelectAll()
            lvEreignisInfo.Enabled = False
            chkErInfoDevAll.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the earliest and latest EreignisDatum, then stores and shows them as whole days, and
    ''' then reads MinLfdNr. If the date read fails, DbError is set and nothing on the form changes.
    ''' DbError is only ever set to True here, so callers pass in False.
    ''' </summary>
    Private Sub Set_MinMaxDatum(ByRef DbError As Boolean)
        Dim xMinDt As String
        Dim xMaxDt As String
        Dim xTable As String
        Dim xField As String

        xMinDt = ""
        xMaxDt = ""
        xTable = "quadalin.Ereignisse"
        xField = "EreignisDatum"
        If Not Get_MinMaxDatum(xTable, xField, xMinDt, xMaxDt) Then
            DbError = True
            Exit Sub
        End If

        ' Only the first 11 characters of each bound are kept and the time is replaced. The range
        ' therefore always covers whole days: the earliest day from 00:00:00 and the latest day to
        ' 23:59:59.
        DateTimeVon.Value = Mid(xMinDt, 1, 11) & "00:00:00"
        DateTimeBis.Value = Mid(xMaxDt, 1, 11) & "23:59:59"
        txtDatumVon.Text = Microsoft.VisualBasic.Left(DateTimeDbToGr(DateTimeVon.Value), 10)
        txtZeitVon.Text = "00:00"
        txtDatumBis.Text = Microsoft.VisualBasic.Left(DateTimeDbToGr(DateTimeBis.Value), 10)
        txtZeitBis.Text = "23:59"

        ' Get_Result can set DbError too, so a failure here also counts as a load failure for the
        ' callers.
        MinLfdNr = Get_Result(xTable, "min(LfdNr)", "", DbError)
    End Sub

    ''' <summary>
    ''' Fills the info list with up to MaxListEntries rows, newest first, and skips rows without a
    ''' date. A user whose ZGR_HISTORY_ZUTRITT right is 0 sees only rows with StammNr 0. Each item
    ''' shows EreignisInfo with icon 2, then StammNr, KartenNr, a sortable date and, optionally,
    ''' MandantNr. Tag keeps EreignisInfoNr.
    ''' </summary>
    Private Sub Get_EreignisInfo_lv1(ByVal lv1 As cyvilor.ctrl_lv, ByRef DbError As Boolean)
        Dim xTableName As String
        Dim xFields As String
        Dim xFilter As String
        Dim xOrder As String
        Dim Fields(,) As String
        Dim litem As System.Windows.Forms.ListViewItem
        Dim RowCntO As Integer
        Dim GetRowCnt As Integer
        Dim xRowsReq As Integer
        Dim xColsReq As Integer
        Dim tmpDbError As Boolean

        lv1.Clear(False)

        xTableName = "quadalin.Ereignis_Infos"
        xFields = "EreignisInfoNr,EreignisDatum,StammNr,KartenNr,EreignisInfo,MandantNr"
        xFilter = "where EreignisDatum is not null"
        xOrder = "order by EreignisDatum desc"
        If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = 0 Then
            xFilter = xFilter & " and StammNr=0"
        End If

        xRowsReq = MaxListEntries
        xColsReq = 6
        ReDim Fields(xRowsReq, xColsReq)

        ' Both list loads set CheckMandant right before their read. The single-value reads in
        ' CheckAnlagenNr and DeviceNrInEreignisse do not set it.
        CheckMandant = True
        ' Only the return value decides success here; tmpDbError is not looked at.
        If Not ReadXRowsXFields(xTableName, xFields, xFilter, xOrder, xColsReq, xRowsReq, Fields, 100, GetRowCnt, tmpDbError, 0, 0) Then
            'nicht gefunden - oder Fehler
            Fields = Nothing
            DbError = True
            Exit Sub
        End If

        ' An empty table is not an error. The list stays empty, and the callers can still enable
        ' OK.
        If GetRowCnt = 0 Then
            Fields = Nothing
            Exit Sub 'nicht gefunden
        End If

        For RowCntO = 1 To GetRowCnt
            litem = lv1.ListItems.Add(Fields(RowCntO, 5), 2)
            ' A StammNr of "0" is shown as an empty cell. Any other value is padded to 6
            ' characters for aligned sorting.
            If Fields(RowCntO, 3) = "0" Then
                litem.SubItems.Add("")
            Else
                litem.SubItems.Add(strSpaceS(Fields(RowCntO, 3), 6))
            End If
            litem.SubItems.Add(strSpaceS(Fields(RowCntO, 4), STAMM1.KartenNrLen))
            litem.SubItems.Add(DateTimeDbToSort(Fields(RowCntO, 2)))
            ' The Mandant cell is added under the same ShowMandant condition that adds its column
            ' in Load, so cells and columns line up.
            If ShowMandant Then litem.SubItems.Add(Fields(RowCntO, 6))
            litem.Tag = Fields(RowCntO, 1)
        Next RowCntO
        Fields = Nothing
        ' This line is reached only with at least one row, so item 0 exists.
        Call xSetFocused(lv1.ListItems.Item(0), False)
    End Sub

    ''' <summary>
    ''' Tells whether any row in quadalin.Ereignisse carries this device number, reading at most one
    ''' row. When MinLfdNr is 1 it returns True without a query. The number goes into the filter as
    ''' it stands, so it must be plain numeric text like the DeviceNr values read from the device
    ''' view.
    ''' </summary>
    Private Function DeviceNrInEreignisse(ByVal xDeviceNr As String, ByRef DbError As Boolean) As Boolean
        Dim xTableName As String
        Dim xFields As String
        Dim xFilter As String
        Dim xOrder As String
        Dim Fields(,) As String
        Dim xRowsReq As Integer
        Dim xColsReq As Integer
        Dim RowCntO As Integer
        Dim GetRowCnt As Integer
        Dim tmpDbError As Boolean

        If MinLfdNr = 1 Then
            DeviceNrInEreignisse = True
            Exit Function
        End If

        xTableName = "quadalin.Ereignisse"
        xFields = "DeviceNr"
        xFilter = "where DeviceNr=" & xDeviceNr
        xOrder = ""

        xRowsReq = 1
        xColsReq = 1
        ReDim Fields(xRowsReq, xColsReq)

        ' A failed read sets DbError and leaves the result False. The device loop then stops.
        If Not ReadXRowsXFields(xTableName, xFields, xFilter, xOrder, xColsReq, xRowsReq, Fields, 100, GetRowCnt, tmpDbError, 0, 1) Then
            'nicht gefunden - oder Fehler
            DbError = True
        Else
            ' The match is checked by text comparison against the number that was asked for.
            DeviceNrInEreignisse = (Fields(1, 1) = xDeviceNr)
        End If

        Fields = Nothing
    End Function

    ''' <summary>
    ''' Lists the distinct devices from quadalin.VEreignis_Info_Devices, sorted by type,
    ''' description, reader and number. The array is sized to the row count of quadalin.Devices. A
    ''' device is kept only if DeviceNrInEreignisse finds events for it. Each item shows
    ''' Beschreibung with a type icon, then DeviceNr, LeserNr and, optionally, MandantNr. Tag keeps
    ''' DeviceNr.
    ''' </summary>
    Private Sub Get_EreigInfoDevice_lv1(ByVal lv1 As cyvilor.ctrl_lv, ByRef DbError As Boolean)
        Dim xTableName As String
        Dim xFields As String
        Dim xFilter As String
        Dim xOrder As String
        Dim Fields(,) As String
        Dim litem As System.Windows.Forms.ListViewItem
        Dim RowCntO As Integer
        Dim GetRowCnt As Integer
        Dim xRowsReq As Integer
        Dim xColsReq As Integer
        Dim xDbRowsReq As Integer
        Dim xDeviceNr As String
        Dim iIcon As Integer
        Dim tmpDbError As Boolean

        lv1.Clear(False)

        ' The row capacity for the device view is the row count of quadalin.Devices.
        xDbRowsReq = Get_Count("quadalin.Devices", "", 1, DbError)
        If DbError Then Exit Sub 'Fehler

        xTableName = "quadalin.VEreignis_Info_Devices"
        xFields = "distinct DeviceNr,DeviceTyp,Beschreibung,LeserNr,MandantNr"
        xFilter = ""
        xOrder = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"

        xRowsReq = xDbRowsReq
        ReDim Fields(xRowsReq, 5)

        CheckMandant = True
        If Not ReadXRowsXFields(xTableName, xFields, xFilter, xOrder, 5, xRowsReq, Fields, 100, GetRowCnt, tmpDbError, 0, 0) Then
            'nicht gefunden - oder Fehler
            DbError = True
            GoTo lblExit
        End If

        ' With no rows it returns early, so no item gets focus.
        If GetRowCnt <= 0 Then Exit Sub 'nicht gefunden

        For RowCntO = 1 To GetRowCnt
            'nur Devices ausgeben, deren devicenr in xxa vorkommt
            xDeviceNr = Fields(RowCntO, 1)
            ' A device without events is skipped. A query error ends the loop with DbError set,
            ' the rows added so far stay in the list, and LoadEvtDb treats the load as failed.
            If Not DeviceNrInEreignisse(xDeviceNr, DbError) Then
                If DbError Then 'Fehler
                    Exit For
                Else
                    GoTo lblSkip
                End If
            End If
            ' The icon depends on both the DeviceTyp text and the numeric device number given by
            ' valI.
            iIcon = IconIdx_Device(Fields(RowCntO, 2), valI(xDeviceNr, False))
            litem = lv1.ListItems.Add(Fields(RowCntO, 3), iIcon)
            litem.SubItems.Add(xDeviceNr)
            litem.SubItems.Add(strSpaceS(Fields(RowCntO, 4), DEVICE1.LeserNrLen))
            If ShowMandant Then litem.SubItems.Add(Fields(RowCntO, 5))
            litem.Tag = Fields(RowCntO, 1)
lblSkip:
        Next RowCntO
lblExit:
        Fields = Nothing
        ' Every device may have been skipped, so focus is set only when at least one item was
        ' added.
        If lv1.Count > 0 Then Call xSetFocused(lv1.ListItems.Item(0), False)
    End Sub

    ''' <summary>
    ''' Checks the four boxes in order: start date, start time, end date, end time. The first bad
    ''' one makes it return False; with DoAction it also beeps and focuses that box. Each box that
    ''' passes gets its normalised text written back when DoAction is True. xVon and xBis are
    ''' written as soon as their part passes, so a later failure can leave xVon already updated.
    ''' </summary>
    Private Function ZeitraumCheck(ByRef xVon As String,
                                   ByRef xBis As String,
                                   ByVal DoAction As Boolean) As Boolean
        Dim xDatum As String
        Dim xZeit As String
        Dim lvon As Long, lbis As Long

        xDatum = ""
        xZeit = ""
        If Not DateCheck(txtDatumVon.Text, xDatum) Then
            If DoAction = True Then
                BeepZ()
                txtDatumVon.Focus()
            End If
            Exit Function
        End If

        If DoAction = True Then txtDatumVon.Text = xDatum
        If Not TimeCheck(txtZeitVon.Text, xZeit) Then
            If DoAction = True Then
                BeepZ()
                txtZeitVon.Focus()
            End If
            Exit Function
        End If

        If DoAction = True Then txtZeitVon.Text = xZeit
        xVon = Date10ToDb(xDatum) & " " & xZeit & ":00"
        ' Comparison key: the date integer followed by the time integer padded to 4 digits.
        ' Example: a date integer of 100 with a time integer of 930 gives 1000930. An end on the
        ' same day with time integer 45 gives 1000045, which is smaller, so the range is rejected.
        ' An end equal to the start is allowed.
        lvon = valL(CStr(Date10ToInteger(xDatum)) & str0(Time5ToInteger(xZeit), 4))

        If Not DateCheck(txtDatumBis.Text, xDatum) Then
            If DoAction = True Then
                BeepZ()
                txtDatumBis.Focus()
            End If
            Exit Function
        End If

        If DoAction = True Then txtDatumBis.Text = xDatum
        If Not TimeCheck(txtZeitBis.Text, xZeit) Then
            If DoAction = True Then
                BeepZ()
                txtZeitBis.Focus()
            End If
            Exit Function
        End If

        If DoAction = True Then txtZeitBis.Text = xZeit
        ' The end uses ":59" seconds so that the whole end minute belongs to the range.
        xBis = Date10ToDb(xDatum) & " " & xZeit & ":59"
        lbis = valL(CStr(Date10ToInteger(xDatum)) & str0(Time5ToInteger(xZeit), 4))

        If lbis < lvon Then
            If DoAction = True Then
                BeepZ()
                ' An end before the start puts focus on the end date box, not on the time.
                txtDatumBis.Focus()
            End If
            Exit Function
        End If

        ZeitraumCheck = True
    End Function

#End Region

#End Region

#Region "Eventhandler"

    ''' <summary>
    ''' Loads the database picked in the combo. It is ignored while Load fills the form and while
    ''' another load is busy. If setting SelectedIndex in cmdDB_Click raises ClickX, the busy
    ''' pointer makes this handler return, so the database is loaded only once. Focus moves to cmdDB
    ''' before the combo is disabled.
    ''' </summary>
    Private Sub cbDB_ClickX() Handles cbDB.ClickX
        Dim xevtdb As String

        If UnloadMode = CONSTS.UnloadModeEnum.ulLoading Then Exit Sub
        If MousePointer > 0 Then Exit Sub
        MousePointer = 11
        xevtdb = cbDB.SelectedItem
        Call xSetFocus(cmdDB, False)
        cbDB.Enabled = False
        Call LoadEvtDb(xevtdb)
        cbDB.Enabled = True
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' A single event code, meaning any index above EventGroupIdx, forces "all info entries" and
    ''' locks that box. A group entry unlocks it. lvEreignisInfo_ClickX does the reverse, so a
    ''' single code and an info selection never stay chosen together.
    ''' </summary>
    Private Sub cbEreignisNr_ClickX() Handles cbEreignisNr.ClickX
        If UnloadMode = CONSTS.UnloadModeEnum.ulLoading Then Exit Sub
        If lvEreignisInfo.Count <= 0 Then Exit Sub
        If cbEreignisNr.ListIndex > EventGroupIdx Then
            chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Checked
            chkErInfoAll.Enabled = False
        Else
            chkErInfoAll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Unchecking the box enables options 1 and 2 again only when exactly one device is selected.
    ''' lvEreigInfoDevice_ClickX applies the same rule.
    ''' </summary>
    Private Sub chkErInfoDevAll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkErInfoDevAll.CheckStateChanged
        If chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Checked Then
            If optSort(2).Enabled Then
                'mehrere devices und nach dem Inhalt suchen - nicht erlaubt.
                optSort(0).Checked = True
                optSort(1).Enabled = False
                optSort(2).Enabled = False
            End If
        Else
            If lvEreigInfoDevice.SelectCount = 1 Then
                If Not optSort(2).Enabled Then
                    optSort(1).Enabled = True
                    optSort(2).Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens an event database through the file dialog. The file that is already connected as the
    ''' main database is refused with a message. Otherwise the old connection is closed. An unlocked
    ''' file is added to cbDB as "evt4db:" plus the lower-cased path, or an equal existing entry is
    ''' reselected, and then loaded. For a locked file, the entry currently selected in the combo is
    ''' loaded again so the form is not left disconnected.
    ''' </summary>
    Private Sub cmdDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDB.Click
        Dim xevtdb As String
        Dim fpath As String
        Dim i As Integer
        Dim j As Integer

        If MousePointer > 0 Then Exit Sub
        MousePointer = 11
        'Dateidialog aktivieren
        xevtdb = EvtDbSearch()
        If xevtdb <> "" Then
            If StrEqual(xevtdb, ActDbFile) Then
                'nicht erlaubt
                MsgBox1(using1S(LG(1344), xevtdb), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "")
            Else
                If EvtConnected Then EvtDisconnectQuadalin()
                If Not FileIsLocked(xevtdb, True) Then
                    ' Lower-casing the path means the same file picked with different letter case
                    ' finds the entry added earlier instead of adding a duplicate.
                    fpath = "evt4db:" & LCase(xevtdb)
                    j = -1
                    For i = 0 To cbDB.ListCount - 1
                        If StrEqual(cbDB.List(i), fpath) Then
                            j = i
                            Exit For
                        End If
                    Next i
                    If j >= 0 Then
                        cbDB.SelectedIndex = j
                    Else
                        cbDB.SelectedIndex = cbDB.Items.Add(fpath)
                    End If
                    LoadEvtDb(fpath)
                Else
                    LoadEvtDb(CStr(cbDB.SelectedItem))
                End If
            End If
        End If
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Any mode other than ulUser keeps FormClosing from starting the unload timer. The closed
    ''' dialog therefore keeps its lists and InitDone, and when it is shown again Shown skips the
    ''' reload and Load only re-centres the selections.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Reads the selections, checks the range, flags the changed bounds and closes with OK. The
    ''' counts and flags are reset first, so a failed range check leaves them at 0.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim i As Integer

        SelectDatum = 0
        ErInfoSelCnt = 0
        ErDeviceSelCnt = 0

        ' An unchecked box with nothing selected is checked again, so the next block and the
        ' callers treat it as "all". Example: no info rows selected gives ErInfoSelCnt 0, and the
        ' box goes back to Checked.
        If chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            ErInfoSelCnt = lvEreignisInfo.SelectCount
            chkErInfoAll.CheckState = CCheckBoxState(CBoolToAbsI(ErInfoSelCnt = 0))
        End If

        If chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            ' Scrolls the first selected info row into view. This is what is visible if the dialog
            ' stays open after a failed range check.
            For i = 0 To lvEreignisInfo.Count - 1
                If lvEreignisInfo.ListItems.Item(i).Selected Then
                    lvEreignisInfo.ListItems.Item(i).EnsureVisible()
                    Exit For
                End If
            Next i
        End If

        If chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            ErDeviceSelCnt = lvEreigInfoDevice.SelectCount
            chkErInfoDevAll.CheckState = CCheckBoxState(CBoolToAbsI(ErDeviceSelCnt = 0))
        End If

        If chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            For i = 0 To lvEreigInfoDevice.Count - 1
                If lvEreigInfoDevice.ListItems.Item(i).Selected Then
                    lvEreigInfoDevice.ListItems.Item(i).EnsureVisible()
                    Exit For
                End If
            Next i
        End If

        ' An invalid range beeps and keeps the dialog open. ZeitraumCheck has already moved focus
        ' to the bad box.
        If Not ZeitraumCheck(xDateTimeVon, xDateTimeBis, True) Then
            BeepZ()
            Exit Sub
        End If

        ' Each bound is compared as text with the stored full-range value. Example: if only the
        ' end date was moved earlier, the start still matches and SelectDatum becomes 2.
        If xDateTimeVon <> DateTimeVon.Value Then SelectDatum = 1
        If xDateTimeBis <> DateTimeBis.Value Then SelectDatum = SelectDatum Or 2

        ' Group entries carry ItemData -1 to -7 and single codes carry their code number. Tag
        ' therefore reads, for example, "SEL-2" for the second group or "SEL17" for code 17.
        Me.Tag = "SEL" & cbEreignisNr.ItemData(cbEreignisNr.ListIndex)
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Only plain F1, key code 112, opens the help topic. Integer division by &amp;H10000 leaves
    ''' the modifier bits of KeyData, so Shift, Ctrl or Alt make it return.
    ''' </summary>
    Private Sub searchF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If Shift <> 0 Then Exit Sub
        Select Case KeyCode
            Case 112
                els5F.ShowHelpContextID(6310)
        End Select
    End Sub

    ''' <summary>
    ''' One-time data load after the form first appears; a later Shown only sets ulUser again. It
    ''' loads in the same order as LoadEvtDb, then finds the last event folder, decides USE_FBSQLEVT
    ''' and works out ActDbFile. OK is enabled only when the bounds and both lists loaded without
    ''' error, while Esc is always enabled.
    ''' </summary>
    Private Sub searchF_Shown(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Dim lpos As Integer
        Dim fpos As Integer
        Dim xTmpDbPath As String
        Dim DbError As Boolean

        If InitDone Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If
        InitDone = True
        Me.Refresh()


        MousePointer = 11
        ScreenMousePointer = 11
        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        Call pause(100)

        Call Set_MinMaxDatum(DbError)
        If Not DbError Then
            Call Get_EreignisInfo_lv1(lvEreignisInfo, DbError)
            If Not DbError Then
                Call Get_EreigInfoDevice_lv1(lvEreigInfoDevice, DbError)
                If Not DbError Then
                    ' The folder from Read_VarConfig "C5" wins. The saved setting is used only
                    ' when that comes back empty.
                    EvtDbPath = Read_VarConfig("C5", DbError)
                    If EvtDbPath = "" Then
                        EvtDbPath = GetSetting(AppTitle, "Settings", DB_SERV & searchF_EvtDbPath, "")
                    End If

                    If USE_FBSQL Then
                        ' The .fdb-only dialog is used when no folder is known, or when the known
                        ' folder has no evt4.db.
                        USE_FBSQLEVT = (EvtDbPath = "")
                        If Not USE_FBSQLEVT Then
                            xTmpDbPath = EvtDbPath & "evt4.db"
                            If Not FileExists(xTmpDbPath, False) Then USE_FBSQLEVT = True
                        End If
                    Else
                        USE_FBSQLEVT = False
                    End If

                    If SQLCLIENT Or USE_MSSQL Then
                        ActDbFile = "..."
                    ElseIf USE_FBSQL Then
                        ActDbFile = Get_ODBC_SqlInfo(16)
                        ' Strips a prefix before the first ":" when that colon comes before a
                        ' drive ":\". Example: "host:C:\d\x.fdb" gives fpos 5 and lpos 7, so the
                        ' result is "C:\d\x.fdb". For "C:\d\x.fdb" both positions are 2, and with
                        ' no ":\" lpos is 0, so the text stays unchanged in both cases.
                        fpos = InStr(1, ActDbFile, ":", vbTextCompare)
                        lpos = InStr(1, ActDbFile, ":\", vbTextCompare)
                        If fpos < lpos Then
                            xTmpDbPath = ActDbFile
                            ActDbFile = Mid(xTmpDbPath, fpos + 1)
                        End If
                    Else
                        ' Asks the connected database for its own file through the
                        ' db_property('File') expression.
                        ActDbFile = Get_Field("", "db_property('File')", "", DbError, False)
                    End If

                    cmdOk.Enabled = True
                End If
            End If
        End If
        cmdEsc.Enabled = True
        Call xSetFocus(cmdOk, False)
        ScreenMousePointer = 0
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' On a repeat load of a form that still exists, it only centres and focuses the selected row
    ''' in each list. Otherwise it sets the flag and builds the code list, columns, sort options and
    ''' database choices. UnloadMode stays ulLoading until Shown, so setting the combo indexes here
    ''' does not run their ClickX handlers.
    ''' </summary>
    Private Sub searchF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim Idx As Integer
        Dim xEvt As Boolean
        Dim DbError As Boolean
        Dim XDeviceTypNrLVS04 As Boolean
        Dim XDeviceTypNrLVT04 As Boolean
        Dim XDeviceTypNrLCM04 As Boolean
        Dim XDeviceTypNrACM04 As Boolean
        Dim XDeviceTypNrLAS04 As Boolean
        Dim XDeviceTypNrLSC04 As Boolean
        Dim XDeviceTypNrLTK08 As Boolean
        Dim xDeviceTypPTG As Boolean
        Dim xDeviceTypSG4 As Boolean
        Dim xDeviceTypSC As Boolean
        Dim xEventBrand As Boolean
        Dim ltv1 As cyvilor.ctrl_lv
        ' ELS_5.searchF_loaded is set on the first load and cleared in searchF_Disposed. Only a
        ' new form therefore goes through the full build.
        If ELS_5.searchF_loaded Then
            'Set focus
            ltv1 = lvEreignisInfo
            If ltv1.SelectCount > 0 Then
                Idx = ltv1.SelectedItems.Item(0).Index
                CenterListItemIndex(lvEreignisInfo, Idx, False)
                xSetFocused(ltv1.ListItems(Idx), True)
            End If
            ltv1 = Nothing
            ltv1 = lvEreigInfoDevice
            If ltv1.SelectCount > 0 Then
                Idx = ltv1.SelectedItems.Item(0).Index
                CenterListItemIndex(lvEreigInfoDevice, Idx, False)
                xSetFocused(ltv1.ListItems(Idx), True)
            End If
            ltv1 = Nothing
            Exit Sub
        Else
            searchF_loaded = True
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        'vorziehen und oben plazieren
        Me.CenterToParent()

        Me.Text = LG(630)             'Ereignis88 Inquiry
        frmSearch.Text = LG(631)      'Ereignis88 Inquiry
        lblEreignisNr.Text = LG(632) & " :"
        chkErInfoAll.Text = LG(634)
        chkErInfoDevAll.Text = LG(717)
        chkErInfoDevAll.Enabled = True

        '-----Eventcode-Liste-----------------------------
        With cbEreignisNr
            ' Group entries come first, with ItemData -1 to -7, and EventGroupIdx ends at the
            ' index of the last one. With full access, KOMGEH and no V10_VERSION, all seven are
            ' added and EventGroupIdx is 6. With restricted access and V10_VERSION, only -1, -2,
            ' -4 and -6 are added and it is 3.
            EventGroupIdx = -1
            Idx = .AddItem(LG(635), -1)
            .ItemData(Idx) = -1

            incrI(EventGroupIdx, 1)
            Idx = .AddItem(LG(233), -1)
            .ItemData(Idx) = -2

            incrI(EventGroupIdx, 1)
            If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then
                Idx = .AddItem(LG(234), -1)
                .ItemData(Idx) = -3

                incrI(EventGroupIdx, 1)
            End If
            Idx = .AddItem(LG(235), -1)
            .ItemData(Idx) = -4

            incrI(EventGroupIdx, 1)
            If Not V10_VERSION Then
                Idx = .AddItem(LG(236), -1)
                .ItemData(Idx) = -5

                incrI(EventGroupIdx, 1)
            End If
            Idx = .AddItem(LG(237), -1)
            .ItemData(Idx) = -6

            incrI(EventGroupIdx, 1)
            If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then
                If KOMGEH Then
                    Idx = .AddItem(LG(636), -1)
                    .ItemData(Idx) = -7

                    incrI(EventGroupIdx, 1)
                End If
            End If
        End With
        'vars
        XDeviceTypNrLVS04 = DeviceTypExists("'34'", DbError)
        If Not DbError Then XDeviceTypNrLVT04 = DeviceTypExists("'36'", DbError)
        If Not DbError Then XDeviceTypNrLCM04 = DeviceTypExists("'3C'", DbError)

        XDeviceTypNrACM04 = If(XXX_ACM_DEVICES, True, XDeviceTypNrLCM04)
        If Not DbError Then XDeviceTypNrLSC04 = DeviceTypExists("'3E','3F'", DbError)
        If Not DbError And XXX_PRO_DEVICES Then
            XDeviceTypNrLAS04 = DeviceTypExists(AddHk("22") & "," & AddHk("47") & "," & AddHk("4B") & "," & AddHk("4F"), DbError)
            If Not DbError Then xDeviceTypPTG = DeviceTypExists(AddHk("4D") & "," & AddHk("4F"), DbError)
        End If
        If Not DbError Then XDeviceTypNrLTK08 = DeviceTypExists(AddHk("47"), DbError)

        If Not DbError Then xDeviceTypSG4 = DeviceTypExists("'21','22'", DbError)
        If Not DbError Then xDeviceTypSC = DeviceTypExists("'26','2E','2F','48','28','50','53','58','5C','62','71'", DbError)
        If xDeviceTypSC Then XDeviceTypNrLAS04 = True

        'Prüfung, ob Eventcode verwendet wird
        For i = 0 To 299
            If xEventDesc(i) <> "" Then
                If xEventDesc(i) = "(" & CStr(i) & ")" Then GoTo lblnext

                xEvt = False
                ' Codes 48, 227 to 231 and 256 are listed whenever they have a description. Codes
                ' 128 to 131 need the ACCESS_ALL right. Codes 69, 71, 72 and 73 need debug mode as
                ' well as XXX_BUT_DEVICES. Codes 32, 33, 160 and 161 are never listed.
                Select Case i
                    Case 0 'HARDWARERESET_STROMAUSFALL
                        xEvt = XXX_ELS_DEVICES
                    Case 1 'HARDWARERESET_STARTTASTE 
                        xEvt = (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 2 'HARDWARERESET_REPARATURRESET
                        xEvt = (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 3 'HARDWARERESET            
                        xEvt = (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 5 'TEST-MODUS 
                        xEvt = XXX_BUT_DEVICES
                    Case 6 'BETRIEBSMODUS
                        xEvt = XXX_BUT_DEVICES
                    Case 7 'TEST-BATT. MECHANIK ACTIV
                        xEvt = xDeviceTypSC
                    Case 8 'BATT. MECHANIK AUSGELÖST
                        xEvt = xDeviceTypSC
                    Case 10 'PAKETNUMMER FEHLER     
                        xEvt = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 11 'LESERNUMMER FEHLER
                        xEvt = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 12 'SCHLÜSSEL VERLOREN
                        xEvt = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 13 'ANMELDEN ABBRUCH      
                        xEvt = XXX_BUT_DEVICES
                    Case 14 'RESET LEBESDAUERZAEHLER
                        xEvt = XXX_OEM_DEVICES
                    Case 15 'SCHLIESSVERSUCH SC VERRIEGELT IWS - IDIS
                        xEvt = (XXX_OEM_DEVICES Or XDeviceTypNrACM04 Or xDeviceTypSC)
                    Case 16 'DEVICE NICHT GÜLTIG    
                        xEvt = (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 17 'DEVICE SPERRE          
                        xEvt = (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 18 'SCHALTUHR DEVICE ANLEGEN
                        xEvt = XXX_PRO_DEVICES
                    Case 19 'SCHALTUHR DEVICE ÄNDERN
                        xEvt = XXX_PRO_DEVICES
                    Case 20 'SCHALTUHR DEVICE GELÖSCHT
                        xEvt = XXX_PRO_DEVICES
                    Case 21 'SCHALTUHR ZTR ANLEGEN
                        xEvt = XXX_PRO_DEVICES
                    Case 22 'SCHALTUHR ZTR ÄNDERN
                        xEvt = XXX_PRO_DEVICES
                    Case 23 'INSTALLATIONS-ID BEAR.
                        xEvt = (XDeviceTypNrLTK08 Or XDeviceTypNrLSC04 Or XXX_PRO_DEVICES)
                    Case 24 'SCHALTUHR ZTR GELÖSCHT
                        xEvt = XXX_PRO_DEVICES
                    Case 25 'PAKETNUMMER ÄNDERN
                        xEvt = xDeviceTypSG4
                    Case 26 'PAKETNUMMER GELÖSCHT
                        xEvt = (XDeviceTypNrLTK08 Or XDeviceTypNrLSC04 Or XXX_PRO_DEVICES)
                    Case 27 'SCHALTUHR MODUS AUTO 
                        xEvt = PRO_TRSMODE_INTELLIGENT
                    Case 28 'SCHALTUHR SOMMERZEIT AN
                        xEvt = XXX_PRO_DEVICES
                    Case 29 'SCHALTUHR SOMMERZEIT AUS
                        xEvt = XXX_PRO_DEVICES
                    Case 30 'LESERNUMMER BEARB.
                        xEvt = (xDeviceTypSG4 Or XXX_PRO_DEVICES)
                    Case 31 'LESERNUMMER GELÖSCHT
                        xEvt = xDeviceTypSC
                    Case 32 '---
                        xEvt = False
                    Case 33 '---
                        xEvt = False
                    Case 34 'SCHALTUHR ZTR NICHT SCHALTBAR
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 35 'SCHALTUHR JAHRESPROGRAMM-AKTIVIERUNGSZEITRAUM
                        xEvt = (XXX_ELS_DEVICES Or XDeviceTypNrLCM04)
                    Case 36 'STILLE ALARM AKTIV
                        xEvt = xDeviceTypSC
                    Case 37 'STILLE ALARM NICHT AKTIV
                        xEvt = xDeviceTypSC
                    Case 38 'FERNSCHLIESSEN  
                        xEvt = xDeviceTypSC
                    Case 39 'FERNÖFFNEN      
                        xEvt = xDeviceTypSC
                    Case 40 'FERNSICHERN     
                        xEvt = xDeviceTypSC
                    Case 41 'NACHT/TAG SCHLIESSEN 
                        xEvt = xDeviceTypSC
                    Case 48 'Kennlinie
                        xEvt = True
                    Case 49 'Installation ID angelegt
                        xEvt = (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 50 'Installation ID geändert
                        xEvt = XXX_BUT_DEVICES
                    Case 51 'Installation ID gelöscht
                        xEvt = XXX_BUT_DEVICES
                    Case 52 'Reservierung angelegt
                        xEvt = (XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 64 'PHC Event
                        xEvt = (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 65 'PHC angelegt
                        xEvt = XXX_BUT_DEVICES
                    Case 66 'PHC aktualisiert
                        xEvt = XXX_BUT_DEVICES
                    Case 67 'PHC neu generiert
                        xEvt = XXX_BUT_DEVICES
                    Case 68 'Import Fingerprint info
                        xEvt = XXX_BUT_DEVICES
                    Case 69 'Angemeldet Fingerprint-Generator
                        xEvt = (XXX_BUT_DEVICES And DO_DEBUGMODE)
                    Case 70 'Erstellt PHC zu Blacklist
                        xEvt = XXX_BUT_DEVICES
                    Case 71 'Abgemeldet Fingerprint-Gen
                        xEvt = (XXX_BUT_DEVICES And DO_DEBUGMODE)
                    Case 72 'Suche Kartenleser (5)
                        xEvt = (XXX_BUT_DEVICES And DO_DEBUGMODE)
                    Case 73 'Anmelden Kartenleser OK
                        xEvt = (XXX_BUT_DEVICES And DO_DEBUGMODE)
                    Case 80 'Bewegungsmoni.
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or XDeviceTypNrACM04 Or XDeviceTypNrLSC04)
                    Case 81 'Tueröffnung.
                        xEvt = (XXX_ELS_DEVICES Or XXX_BUT_DEVICES)
                    Case 82 'Oeffner_02
                        xEvt = (XXX_OEM_DEVICES Or XXX_PTG_DEVICES Or XDeviceTypNrACM04 Or XDeviceTypNrLSC04)
                    Case 83 'Stoererkennung_03
                        xEvt = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or XDeviceTypNrACM04 Or XDeviceTypNrLSC04)
                    Case 96 'Diensteru
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 97 'Adminbaut
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 98 'Admin_Buete
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 99 'Instbtn_tage
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 100 'Mon_tl_kriech
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 101 'Mon_lang_tage
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 102 'Mon_kanal_time
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 103 'Mon_Monkanal
                        xEvt = (XXX_ELS_DEVICES Or xDeviceTypSC)
                    Case 104 'Systemmonitor
                        xEvt = (XXX_OEM_DEVICES Or XDeviceTypNrACM04)
                    Case 105 'Peripheriemon
                        xEvt = (XXX_OEM_DEVICES Or XDeviceTypNrACM04)
                    Case 128 '---
                        ' Without the ACCESS_ALL right, xEvt keeps the False it was given before
                        ' the Select, so these codes are not listed.
                        If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then xEvt = True
                    Case 129 'Tuerzu Orientierung oder Suchen
                        If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then xEvt = XXX_ELS_DEVICES
                    Case 130 'Tuer auf
                        If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then xEvt = XXX_ELS_DEVICES
                    Case 131 'Hauptmenue
                        If USER1.ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then xEvt = XXX_ELS_DEVICES
                    Case 132 'DEVICE ENTSPERRT ODER WIEDER AKTIVIERT
                        xEvt = XXX_V10_DEVICES
                    Case 133 'SCHLIESSVERSUCH KO
                        xEvt = XXX_V10_DEVICES
                    Case 144 'ELS-Config geändert
                        xEvt = XXX_ELS_DEVICES
                    Case 145 'Control-Config geändert
                        xEvt = XXX_ELS_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES
                    Case 146 'SMS-Meldung
                        xEvt = (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 147 ' Passcontrol
                        xEvt = (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 148 ' Trigger Camera
                        xEvt = XXX_BUT_DEVICES
                    Case 149 'Block Card
                        xEvt = (XXX_OEM_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 150 'Send Block Card to Device
                        ' PassControlOk must be True as well, so a matching device type alone does
                        ' not list code 150. Code 250 has the same extra condition.
                        xEvt = (PassControlOk And (XDeviceTypNrACM04 Or XXX_PTG_DEVICES))
                    Case 151 'Weekprogramm changed
                        xEvt = (XXX_PRO_DEVICES And PRO_TRSMODE_INTELLIGENT)
                    Case 160 '---
                        xEvt = False
                    Case 161 'Ereignis-Filter angelegt
                        xEvt = False
                    Case 162 'Schaltaktion angelegt
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 163 ' Modus
                        xEvt = (XXX_OEM_DEVICES Or XXX_PTG_DEVICES Or XDeviceTypNrACM04 Or XDeviceTypNrLSC04)
                    Case 164 ' Task
                        xEvt = (XXX_OEM_DEVICES Or XDeviceTypNrACM04)
                        ' Code 164 falls back to the SC device lookup when neither the OEM nor the
                        ' ACM04 condition holds. Code 174 uses the same fallback pattern with SG4
                        ' and PTG.
                        If Not xEvt Then xEvt = xDeviceTypSC
                    Case 165 ' ISM Device Sperren
                        xEvt = XXX_PRO_DEVICES
                    Case 166 ' SwitchScript changed
                        xEvt = (XXX_PRO_DEVICES And PRO_TRSMODE_INTELLIGENT)
                    Case 167 'Einbruchmeldeanlage
                        xEvt = XDeviceTypNrLAS04
                    Case 168 ' Penalty bei Trigger Camera
                        xEvt = XXX_PRO_DEVICES
                    Case 169 ' schließen_auch_wenn_Tür_auf
                        xEvt = xDeviceTypSC
                    Case 170 ' schließen_wenn_Tür_schon_Kalt
                        xEvt = xDeviceTypSC
                    Case 171 ' Mon_AbstellenAlarm
                        xEvt = xDeviceTypSC
                    Case 172 ' Mon_tl_kriech_Abstellen
                        xEvt = xDeviceTypSC
                    Case 174 ' BMA
                        xEvt = xDeviceTypSG4
                        If Not xEvt Then xEvt = xDeviceTypPTG
                    Case 176 ' CloudConfig Card
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 177 ' CloudConfig Card is invalid
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 178 ' CloudConfig Card error
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 179 ' CloudConfig Card OK
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 180 ' CloudConfig Kettensatz
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 181 ' Panikschalter aktiviert
                        xEvt = XXX_ELS_DEVICES
                    Case 182 ' Panikschalter deaktiviert
                        xEvt = XXX_ELS_DEVICES
                    Case 183 ' Invalid Card
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 184 ' Invalid Card
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                    Case 185 ' Installation Einstellungen geändert
                        xEvt = xDeviceTypSC
                    Case 186 ' lernmodus aktivieren
                        xEvt = xDeviceTypSC
                    Case 187 ' SOCKET_CONTROLLER konfigurieren
                        xEvt = xDeviceTypSC
                    Case 188 ' IMPULSE_CONTROLLER konfigurieren
                        xEvt = xDeviceTypSC
                    Case 189 ' SOCKET_CONTROLLER_SET_OUTPUT
                        xEvt = xDeviceTypSC
                    Case 190 ' Internes Vorhängeschloss
                        xEvt = xDeviceTypSC
                    Case 191 ' Pincode geändert
                        xEvt = xDeviceTypSC
                    Case 192 ' Alarm Telefonnummer
                        xEvt = (XXX_ELS_DEVICES Or XXX_PTG_DEVICES)
                    Case 193 ' Test Telefonnummer
                        xEvt = (XXX_ELS_DEVICES Or XXX_PTG_DEVICES)
                    Case 194 'Stiller Alarm
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XDeviceTypNrACM04)
                    Case 195 'Stiller Alarm abgestellt
                        xEvt = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XDeviceTypNrACM04)
                    Case 196 'Alternierend_einschalten
                        xEvt = XXX_ELS_DEVICES
                    Case 197 'Alternierend_ausschalten
                        xEvt = XXX_ELS_DEVICES
                    Case 198 'P3-Ereignis-Gruppe Administrator
                        xEvt = XXX_V10_DEVICES
                    Case 199 ' TitanEinstellungen geändert
                        xEvt = xDeviceTypSC
                    Case 200 ' Telefonnummer geändert
                        xEvt = xDeviceTypSC
                    Case 201, 202 'TACT
                        xEvt = (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 203 'Funktionsgruppen
                        xEvt = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XDeviceTypNrACM04 Or XXX_PRO_DEVICES)
                    Case 204 'Geofence Device erfolgreich angelegt
                        xEvt = XDeviceTypNrLSC04
                    Case 205 'Geofence ungültig
                        xEvt = XDeviceTypNrLSC04
                    Case 206 'Keine Geofence Device
                        xEvt = XDeviceTypNrLSC04
                    Case 207 'Card blacklist full
                        xEvt = (xDeviceTypSG4 Or xDeviceTypSC)
                    Case 209 ' SG4 delete all users
                        xEvt = xDeviceTypPTG
                    Case 210 'Fingerprint geändert
                        xEvt = XDeviceTypNrLSC04
                    Case 211 ' Fingerprint gelöscht
                        xEvt = XDeviceTypNrLSC04
                    Case 218, 219 'APP Keys Send/Received
                        xEvt = (XDeviceTypNrLVS04 Or XDeviceTypNrLVT04)
                    Case 220 'P4-Ereignis-Gruppe Administrator
                        xEvt = (XDeviceTypNrACM04 Or XDeviceTypNrLCM04)
                    Case 221 'Artikel Geändert
                        xEvt = XDeviceTypNrACM04
                    Case 227 'Need Time Synchronisation
                        xEvt = True
                    Case 228 'Need Time Synchronisation
                        xEvt = True
                    Case 229 'Need Time Synchronisation
                        xEvt = True
                    Case 230 'Need Time Synchronisation
                        xEvt = True
                    Case 231 'Need Time Synchronisation
                        xEvt = True
                    Case 233 ' Alarmmeldung iODS
                        xEvt = xDeviceTypPTG
                    Case 234 ' Reaktionsmeldung iODS
                        xEvt = (xDeviceTypPTG Or XDeviceTypNrLCM04)
                    Case 237 ' Reaktionsmeldung iODS Open
                        xEvt = xDeviceTypPTG
                    Case 240 ' Aktionsmeldung
                        xEvt = xDeviceTypPTG
                    Case 241 ' Aktionsmeldung OK
                        xEvt = xDeviceTypPTG
                    Case 242 ' Aktionsmeldung FAIL
                        xEvt = xDeviceTypPTG
                    Case 243 ' Aktionsmeldung RESET
                        xEvt = xDeviceTypPTG
                    Case 248 ' Reaktionsmeldung FAIL
                        xEvt = xDeviceTypPTG
                    Case 249 ' Reaktionsmeldung OK
                        xEvt = xDeviceTypPTG Or XDeviceTypNrLCM04
                    Case 250 ' Reaktionsmeldung RESET
                        xEvt = (xDeviceTypPTG Or XDeviceTypNrLCM04) And PassControlOk
                    Case 256 ' '---iLCS Camera Event---'
                        xEvt = True
                    Case 257 ' iLCS Camera opend
                        xEvt = ELSLINE_ONLINE2
                    Case 258 ' iLCS Manual override
                        xEvt = ELSLINE_ONLINE2
                    Case 280, 281  ' Device Profile changed
                        xEvt = (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
                End Select


                If xEvt Then
                    ' The text is the code number, formatted by using1S with "##0", then " - " and
                    ' the description. ItemData keeps the raw code, which later goes into Tag.
                    Idx = cbEreignisNr.AddItem(using1S("##0", i) & " - " & xEventDesc(i), -1)
                    cbEreignisNr.ItemData(Idx) = i
                End If
            End If
lblnext:
        Next i

        ' This runs while UnloadMode is ulLoading, so cbEreignisNr_ClickX ignores it. The date
        ' boxes stay empty until Shown fills them.
        cbEreignisNr.SelectedIndex = 0
        lblVonBis.Text = LG(637) & " :"
        txtDatumVon.Text = ""
        txtZeitVon.Text = ""
        txtDatumBis.Text = ""
        txtZeitBis.Text = ""
        With lvEreignisInfo
            .SmallIcons = imgEreigInfo16
            ' Widths are in twips and are converted with CPixelsX. With ShowMandant the first
            ' column shrinks from 3405 to 2720, and 2720 plus the 685 Mandant column gives the
            ' original 3405.
            .ColumnHeaders.Add(LG(633), CPixelsX(3405))
            .ColumnHeaders.Add(LG(359), CPixelsX(945), System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(karte, CPixelsX(1200), System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(638), CPixelsX(1785))
            If ShowMandant Then
                .ColumnHeaders.Item(0).Width = CPixelsX(2720)
                .ColumnHeaders.Add(LG(291), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center)
            End If
            Call .FitColumnWidth1(1, 2720)
        End With

        With lvEreigInfoDevice
            .SmallIcons = els5F.imgSmallIcons
            .ColumnHeaders.Add(LG(255), CPixelsX(3405))
            .ColumnHeaders.Add(LG(169), CPixelsX(945), System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(leser, CPixelsX(1200), System.Windows.Forms.HorizontalAlignment.Center)
            If ShowMandant Then
                .ColumnHeaders.Item(0).Width = CPixelsX(2720)
                .ColumnHeaders.Add(LG(291), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center)
            End If
            Call .FitColumnWidth1(1, 2720)
            .Enabled = True
        End With

        frmSort.Visible = True
        frmSort.Text = LG(974)
        optSort(0).Text = LG(639)
        ' With any of these device families, option 1 is hidden and option 2 moves up to 360 twips
        ' below option 0, leaving a single content option. Otherwise options 1 and 2 are the two
        ' variants, labelled with LG(1149) and LG(1150). Both start disabled until exactly one
        ' device is selected.
        If XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES Then
            optSort(1).Visible = False
            optSort(2).Text = LG(641)
            optSort(2).Top = CPixelsY(CTwipsY(optSort(0).Top) + 360)
        Else
            optSort(1).Text = LG(641) & " - " & LG(1149) 'von
            optSort(2).Text = LG(641) & " - " & LG(1150) 'bis
        End If
        optSort(1).Enabled = False
        optSort(2).Enabled = False
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)

        frmDB.Text = ""
        lblDB.Text = LG(1340) & " :"
        ' The first entry, DB_START, is the database already connected; LoadEvtDb opens no new
        ' connection for it. The SelectedIndex change falls in the ulLoading phase.
        cbDB.Items.Add(DB_START)
        cbDB.SelectedIndex = 0
        cmdDB.Text = "..."
        If USE_MSSQL Then
            If ELSLINE_ONLINE2 Then
                Dim szFilter As String
                ' For MSSQL with ELSLINE_ONLINE2, a second fixed entry replaces only the first
                ' ":els5" in DB_START with ":evt5", ignoring case. cmdDB is hidden for MSSQL, so
                ' these fixed entries are the only choices.
                szFilter = Replace(DB_START, ":els5", ":evt5", 1, 1, vbTextCompare)
                cbDB.Items.Add(szFilter)
            End If
            cmdDB.Visible = False
        Else
            If ELSLINE_ONLINE2 Then
                ToolTip1.SetToolTip(cmdDB, " " & LG(1342) & " ... ")
            Else
                ToolTip1.SetToolTip(cmdDB, " " & LG(1341) & " ... ")
            End If
        End If
        ' While a mandant is selected, the database cannot be switched by either control.
        cbDB.Enabled = Not mandant.MandantSelected
        cmdDB.Enabled = Not mandant.MandantSelected
    End Sub

    Private Sub searchF_FormClosing(ByVal Sender As Object, ByVal eventargs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close in ulUser mode defers to Unload. ulOk and ulCancel keep the form alive for
        ' a later showing, and ulUnload marks the Close that Unload itself calls.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Call StartUnloadTimer()
        End If
    End Sub

    Private Sub searchF_Disposed(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        ' Clearing the flag makes the next new form run the full build in Load.
        searchF_loaded = False
    End Sub

    ''' <summary>
    ''' Clicking the device list drops "all devices". Exactly one selected device enables the
    ''' content options. Any other count falls back to option 0 and disables them, because options 1
    ''' and 2 need a single device.
    ''' </summary>
    Private Sub lvEreigInfoDevice_ClickX() Handles lvEreigInfoDevice.ClickX
        If chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        If lvEreigInfoDevice.SelectCount = 1 Then
            If Not optSort(2).Enabled Then
                optSort(1).Enabled = True
                optSort(2).Enabled = True
            End If
        Else
            If optSort(2).Enabled Then
                optSort(0).Checked = True
                optSort(1).Enabled = False
                optSort(2).Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click counts as OK only while OK is enabled, which means only after a successful
    ''' load.
    ''' </summary>
    Private Sub lvEreigInfoDevice_DblClick() Handles lvEreigInfoDevice.DblClick
        If Not cmdOk.Enabled Then Exit Sub
        Call cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Runs the list search with f2 and tells the list control that the find form is loaded.
    ''' </summary>
    Private Sub lvEreigInfoDevice_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvEreigInfoDevice.xStartFind
        Call Find_lv(Me, f2, lvEreigInfoDevice, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub lvEreignisInfo_DblClick() Handles lvEreignisInfo.DblClick
        If Not cmdOk.Enabled Then Exit Sub
        Call cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Picking an info entry switches the info filter from "all" to the selection. A code list
    ''' index above EventGroupIdx is set back to the first entry.
    ''' </summary>
    Private Sub lvEreignisInfo_ClickX() Handles lvEreignisInfo.ClickX
        If cbEreignisNr.Items.Count > 0 Then
            If cbEreignisNr.ListIndex > EventGroupIdx Then cbEreignisNr.ListIndex = 0
        End If
        If chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
    End Sub

    ''' <summary>
    ''' Same as the device search, but for the info list with f1.
    ''' </summary>
    Private Sub lvEreignisInfo_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvEreignisInfo.xStartFind
        Call Find_lv(Me, f1, lvEreignisInfo, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' Fires for both the button being unchecked and the one being checked; only the newly checked
    ''' button acts. Option 0 unlocks the filters, and options 1 and 2 reset and lock them.
    ''' </summary>
    Private Sub optSort_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSort.CheckedChanged
        Dim Index As Integer = optSort.GetIndex(eventSender)

        If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
            If Index = 0 Then
                Call Set_LfdNr_Controls(True)
            Else
                Call Set_LfdNr_Controls()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each date and time box has the same Tag cycle: MouseDown sets "cancel", and the next
    ''' GotFocus or LostFocus sets "ok" again.
    ''' </summary>
    Private Sub txtDatumBis_GotFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtDatumBis.GotFocus
        If CStr(txtDatumBis.Tag) = "cancel" Then txtDatumBis.Tag = "ok"
    End Sub

    Private Sub txtDatumBis_LostFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtDatumBis.LostFocus
        txtDatumBis.Tag = "ok"
    End Sub

    Private Sub txtDatumBis_MouseDown(ByVal Sender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDatumBis.MouseDown
        txtDatumBis.Tag = "cancel"
    End Sub


    ''' <summary>
    ''' Same Tag cycle as txtDatumBis, for the start date box.
    ''' </summary>
    Private Sub txtDatumVon_GotFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtDatumVon.GotFocus
        If CStr(txtDatumVon.Tag) = "cancel" Then txtDatumVon.Tag = "ok"
    End Sub

    Private Sub txtDatumVon_LostFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtDatumVon.LostFocus
        txtDatumVon.Tag = "ok"
    End Sub

    Private Sub txtDatumVon_MouseDown(ByVal Sender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDatumVon.MouseDown
        txtDatumVon.Tag = "cancel"
    End Sub

    ''' <summary>
    ''' Same Tag cycle as the date boxes, for the end time box.
    ''' </summary>
    Private Sub txtZeitBis_GotFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtZeitBis.GotFocus
        If CStr(txtZeitBis.Tag) = "cancel" Then txtZeitBis.Tag = "ok"
    End Sub

    Private Sub txtZeitBis_LostFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtZeitBis.LostFocus
        txtZeitBis.Tag = "ok"
    End Sub

    Private Sub txtZeitBis_MouseDown(ByVal Sender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZeitBis.MouseDown
        txtZeitBis.Tag = "cancel"
    End Sub

    ''' <summary>
    ''' Same Tag cycle as the date boxes, for the start time box.
    ''' </summary>
    Private Sub txtZeitVon_GotFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtZeitVon.GotFocus
        If CStr(txtZeitVon.Tag) = "cancel" Then txtZeitVon.Tag = "ok"
    End Sub

    Private Sub txtZeitVon_LostFocus(ByVal Sender As Object, ByVal eventArgs As System.EventArgs) Handles txtZeitVon.LostFocus
        txtZeitVon.Tag = "ok"
    End Sub

    Private Sub txtZeitVon_MouseDown(ByVal Sender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZeitVon.MouseDown
        txtZeitVon.Tag = "cancel"
    End Sub

    Private Sub UnloadTimer_Tick(ByVal Sender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer is disabled before Unload so that no second tick can call Unload again while
        ' it is still running.
        UnloadTimer.Enabled = False
        Call Unload()
    End Sub

#End Region
End Class
