' Copies access-control events from the main connection ("Els4ExportCon") into a separate evt5
' database and then deletes the copied rows from the source. On load the form reads the stored
' settings: the group filter (C4), the retention in months (S2), the evt5 directory (C5) and the
' event limit (I5). From these it derives the cut-off timestamp MaxDeleteDate. cmdOk_Click
' connects to evt5 through one of three backends: the sqlany object, DATABASE over ODBC
' (ConnectEVT5_ODBC), or DATABASE when USE_FBSQLEVT is set. It scans the source ordered by LfdNr,
' then works in batches of EVENTS_BY_LOOP rows: it copies devices, infos and events into evt5,
' commits evt5, then deletes the batch from the source and commits. The private
' Select/Insert/Update/Commit wrappers dispatch on the same two flags, and ActiveDbConnection
' records which connection the last successful switch selected.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports hli2odbc4
Imports EVT = evt5export.EVTEXPORT1

Friend Class evtexportF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Random-access file in AppDir with 4-byte records, used only when DATABASE.USE_ODBC is set.
    ''' The scan writes one LfdNr per record and ends the list with a 0 record. The batch loop reads
    ''' the values back, and FormClosing deletes the file.
    ''' </summary>
    Private Const EVT_LFDNR_DAT As String = "evtlfdnr.dat"   'n80371W
    Private Const RTDSK50 As String = "rtdsk50.exe"         'n80286W
    Private Const DBENG50 As String = "dbeng50.exe"         'n80286W

    ''' <summary>
    ''' Journal type passed to DATABASE.Write_Journal after old Ereignis_Infos rows have been
    ''' deleted.
    ''' </summary>
    Private Const JR_D As String = "D"                       'n80267W

    ''' <summary>
    ''' Batch size of the export loop. It is used both as "set rowcount 50" (non-FBSQL) and as
    ''' "select first 50" (FBSQL), and it caps how many LfdNr values go into one "in (...)" list.
    ''' </summary>
    Private Const EVENTS_BY_LOOP As Integer = 50
    ''' <summary>
    ''' Doubles as the progress bar maximum and as a pause length in milliseconds between UI steps.
    ''' </summary>
    Private Const MAX_PBAR As Integer = 200                  'n80308W

    ''' <summary>
    ''' Highest filter index, so EventExportOk has 320 entries: 40 bytes, or 80 hex characters in
    ''' C4. This is why Get_EventFilterData requires a length of exactly 80. Indices 315 to 319 hold
    ''' the five group flags.
    ''' </summary>
    Private Const EV319 As Integer = 319                     'n83309W

    ''' <summary>
    ''' Created in Load only when the backend is not MSSQL. It is used by the wrappers only when
    ''' neither USE_FBSQLEVT nor ConnectEVT5_ODBC is set.
    ''' </summary>
    Private sqlany As sqlany4
    ''' <summary>
    ''' One export flag per event number. Written to and read from config key C4 as a bit string,
    ''' and also used to seed the group checkboxes of the config dialog.
    ''' </summary>
    Private EventExportOk(EV319) As Boolean
    ''' <summary>
    ''' Bit masks in most-significant-first order (index 0 = &amp;H80), filled in Load. Both filter
    ''' routines depend on this order to map flag positions to bits.
    ''' </summary>
    Private xbit(0 To 7) As Byte
    ''' <summary>
    ''' Indices 1 to 5 mirror the group flags 319 down to 315; index 0 is never set. The export
    ''' loops index it with EreignisLogNr + 1, so log number 0 checks group 319.
    ''' </summary>
    Private erLogOk(5) As Boolean

    '----- couple of quadalin globals ------
    Private LfdNr As String
    ''' <summary>
    ''' These fields hold the columns of the event currently being exported, all as strings.
    ''' cmdOk_Click fills them from rec() before calling the EvtHandle* functions, which concatenate
    ''' them directly into SQL value lists.
    ''' </summary>
    Private SystemDatum As String
    Private EreignisDatum As String
    Private EreignisNr As String
    Private EreignisLogNr As String

    ''' <summary>
    ''' DeviceNr is normalised through valI when loaded, so a missing device becomes "0" and the
    ''' device handlers skip it.
    ''' </summary>
    Private DeviceNr As String
    Private DeviceTyp As String
    Private DeviceSerienNr As String
    Private LeserNr As String
    Private DeviceDesc As String

    ''' <summary>
    ''' EreignisInfoNr starts as the source value, but EvtHandleEreignisInfos may replace it with
    ''' the evt5 number. EvtHandleEreignisInfoDevices and EvtHandleEreignisse then use the replaced
    ''' value.
    ''' </summary>
    Private StammNr As String
    Private TransponderTyp As String
    Private TransponderSNr As String
    Private KartenNr As String
    Private EreignisInfoNr As String
    Private EreignisInfo As String

    ''' <summary>
    ''' Both are inserted into SQL without quoting, so they must hold numeric text.
    ''' </summary>
    Private ZE_Buchung As String
    Private MandantNr As String
    '------ end of couple of quadalin globals ---------

    Private ActiveDbConnection As String
    ''' <summary>
    ''' Directory of the evt5 file, always with a trailing backslash after AddBS and persisted as
    ''' config C5. It is also the prefix of the archive file name when the database fills up.
    ''' </summary>
    Private EvtDbPath As String

    ''' <summary>
    ''' Cut-off timestamp in "yyyy-mm-dd hh:mm:ss" form, built by Get_MaxDeleteDate. Only events
    ''' whose SystemDatum is at or before it are exported and deleted.
    ''' </summary>
    Private MaxDeleteDate As String
    ''' <summary>
    ''' Comma-separated 0/1 state of the five groups, e.g. "1,0,1,0,0", shown in the info label.
    ''' </summary>
    Private EvtFilterString As String

    ''' <summary>
    ''' Database name used in the sqlany connect string and in messages; EVT5X_CON is the connection
    ''' name that SetDbConnection switches to.
    ''' </summary>
    Private EVT5X_DBN As String = "evt5db"
    Private EVT5X_CON As String = "evt5Con"

    ''' <summary>
    ''' Lowest and highest LfdNr already in evt5. Both stay 0 when the evt5 Ereignisse table is
    ''' empty, which EvtGetMinMaxSysDate checks.
    ''' </summary>
    Private EvtMinLfdnr, EvtMaxLfdnr As Integer
    ''' <summary>
    ''' EreigCnt read from evt5 EVT_Config. It is added to the new export count to enforce
    ''' EVT.MaxEvtEvents.
    ''' </summary>
    Private EvtEreigCnt As Integer
    ''' <summary>
    ''' Integer dates of the oldest and newest evt5 events. EvtMinSysDate becomes part of the
    ''' archive file name when the database is rotated.
    ''' </summary>
    Private EvtMinSysDate, EvtMaxSysDate As Integer          'n70363W

    ''' <summary>
    ''' Besides the cursor, a nonzero value marks the form as busy. cmdConfig, cmdOk, cmdEsc and
    ''' FormClosing all test it to block re-entry or to turn a close into a cancel request.
    ''' </summary>
    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Set by cmdEsc or a close attempt while busy. The scan and batch loops poll it and stop at
    ''' the next check.
    ''' </summary>
    Private CancelRequest As Boolean
    Private EvtFilterAllActive As Boolean
    ''' <summary>
    ''' Set in Load when the evt5 file is the FBSQL-format one. It makes every wrapper use DATABASE,
    ''' and Remove_QuadaLin, instead of the sqlany object.
    ''' </summary>
    Private USE_FBSQLEVT As Boolean

    ''' <summary>
    ''' Set in cmdOk_Click for MSSQL, or for ODBC with a newer evt5 file. When set, the wrappers use
    ''' DATABASE with unmodified table names.
    ''' </summary>
    Private ConnectEVT5_ODBC As Boolean


    ''' <summary>
    ''' Maps the VB6 cursor codes 0 (default), 11 (wait) and 13 (app starting) onto the form and its
    ''' labels. Any other value raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                    lblEvtDb.Cursor = Cursors.Default
                    lblInfo.Cursor = Cursors.Default
                    lblStatus.Cursor = Cursors.Default
                    lblCount.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                    lblEvtDb.Cursor = Cursors.WaitCursor
                    lblInfo.Cursor = Cursors.WaitCursor
                    lblStatus.Cursor = Cursors.WaitCursor
                    lblCount.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                    lblEvtDb.Cursor = Cursors.AppStarting
                    lblInfo.Cursor = Cursors.AppStarting
                    lblStatus.Cursor = Cursors.AppStarting
                    lblCount.Cursor = Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Fetches up to maxrecL EreignisInfoNr values matching xwhere and deletes each row with its
    ''' own statement. It returns False at the first failed read or delete and leaves the
    ''' transaction to the caller: cmdOk_Click commits or rolls back afterwards.
    ''' </summary>
    Private Function DeleteEreignisInfos(ByVal xtable As String, ByVal xwhere As String, ByVal maxrecL As Integer) As Boolean

        'Deletes the rows of xtable which match xwhere, one EreignisInfoNr at a time
        Dim i, maxrec, r, rc As Integer
        Dim maxcol As Integer = 1
        Dim Record(,) As String
        Dim xfield As String
        Dim xselect, xsql As String
        Dim MoreDataAvailable, DataTruncated As Boolean

        maxrec = maxrecL                                    'n80324W
        ' Caps the record buffer at 32760 rows. With a larger count only the first 32760 matching
        ' infos are deleted in this call.
        If maxrec > 32760 Then maxrec = 32760

        xfield = "EreignisInfoNr"
        ReDim Record(maxrec, maxcol)
        ' Record is 1-based in both dimensions, so the buffer is dimensioned (maxrec, 1) and rows
        ' are read from index 1 to r.
        If Not EVT.ReadXRowsXFields(xtable, xfield, xwhere, "", maxcol, maxrec, Record, 100, MoreDataAvailable, r, DataTruncated) Then Exit Function

        For i = 1 To r
            xselect = Record(i, 1)
            xsql = USINGX.using2S("delete from # where EreignisInfoNr=#", xtable, xselect)
            If Not DATABASE.SQL_ExecDeleteStatement("", "", "", xsql, -198, MoreDataAvailable, "", -1, False) Then Exit Function

            If MoreDataAvailable Then
                rc = rc + 1
            End If
        Next

        Record = Nothing
        DeleteEreignisInfos = True

    End Function

    ''' <summary>
    ''' Enabling narrows the path box to leave room for the browse and new buttons, and also
    ''' switches off automatic mode so that an unattended run cannot continue without a valid path.
    ''' Disabling hides the buttons and widens the box to the full 4950 twips.
    ''' </summary>
    Private Sub EnableFileControls(ByVal DoEnable As Boolean)

        If DoEnable Then
            txtEvtDb.Width = VB6.TwipsToPixelsX(3765)
            txtEvtDb.Enabled = True
            cmdNew.Visible = True
            cmdEvtDb.Visible = True
            EVT.SetSelText(txtEvtDb)
            EVT.DO_AUTOMODE = False
        Else
            txtEvtDb.Enabled = False
            cmdNew.Visible = False
            cmdEvtDb.Visible = False
            txtEvtDb.Width = VB6.TwipsToPixelsX(4950)
        End If

    End Sub

    ''' <summary>
    ''' Packs EventExportOk into hex, eight flags per byte with the lowest index in the top bit. If
    ''' only flags 0 and 2 are set, the first byte is &amp;H80 Or &amp;H20 = &amp;HA0, giving "A0".
    ''' The 40 bytes yield 80 hex characters, stored quoted under C4.
    ''' </summary>
    Private Function Write_EventFilterData() As Boolean

        Dim xdata As String
        Dim value As Integer
        Dim orig_log As Integer

        xdata = ""
        orig_log = 0
        ' orig_log runs 0, 8, …, 312, so the last group covers 312 to 319 and never indexes past
        ' EV319.
        Do While orig_log <= EV319
            value = 0
            For i As Integer = 0 To 7
                Dim log As Integer = orig_log + i
                If EventExportOk(log) Then
                    value = value Or xbit(i)
                End If
            Next i
            xdata = xdata & EVT.hex0(value, 2)
            orig_log = orig_log + 8
        Loop
        Write_EventFilterData = EVT.Write_VarConfig("C4", EVT.AddHk(xdata), True)

    End Function

    ''' <summary>
    ''' Rebuilds EventExportOk, erLogOk and EvtFilterString from config C4. It returns False, and
    ''' changes nothing, only when the config read itself fails.
    ''' </summary>
    Private Function Get_EventFilterData() As Boolean

        Dim i As Integer
        Dim xdata As String
        Dim x, log As Integer                               'n83309W
        Dim value As Byte
        Dim noData As Boolean

        xdata = EVT.Read_VarConfig("C4", noData)

        If Not noData Then
            'The filter is always cleared first and then filled from the stored data,
            'or with the default values if there is no valid stored data.
            System.Array.Clear(EventExportOk, 0, EventExportOk.Length)
            ' Anything other than exactly 80 hex characters, including an empty value, is treated
            ' as "no filter stored".
            If Len(xdata) <> 80 Then
                'There is no stored filter data: init to default values
                log = 0
                ' By default every event number whose xLogNr group is 0, 1 or 2 is enabled,
                ' together with group flags 319, 318 and 317; groups 3 and 4 stay off.
                Do While log <= MAX_EREIGNISNR
                    Select Case EVT.xLogNr(log)
                        Case 0, 1, 2
                            EventExportOk(log) = True
                    End Select
                    log = log + 1
                Loop
                EventExportOk(EV319) = True
                EventExportOk(318) = True
                EventExportOk(317) = True
            Else
                'Format and apply all groups
                For i = 1 To Len(xdata) Step 2
                    ' Each pair of hex digits is parsed as one byte, and its bits are tested in
                    ' xbit order to set flags.
                    value = EVT.valHexStrB(Mid(xdata, i, 2))
                    x = 0
                    Do While x <= 7
                        log = (i - 1) \ 2 * 8 + x           'n83309W
                        If (value And xbit(x)) > 0 Then EventExportOk(log) = True
                        x = x + 1
                    Loop
                Next i
            End If

            ' Copies the five group flags into erLogOk so the export loops can test a row's group
            ' with a single array lookup.
            erLogOk(1) = EventExportOk(EV319)                 'n83309W
            erLogOk(2) = EventExportOk(318)
            erLogOk(3) = EventExportOk(317)
            erLogOk(4) = EventExportOk(316)
            erLogOk(5) = EventExportOk(315)
            ' EvtFilterAllActive ends up True only when all five group flags are False; any
            ' selected group leaves it False.
            If erLogOk(1) And erLogOk(2) And erLogOk(3) And erLogOk(4) And erLogOk(5) Then
                EvtFilterAllActive = False
            ElseIf erLogOk(1) Or erLogOk(2) Or erLogOk(3) Or erLogOk(4) Or erLogOk(5) Then
                EvtFilterAllActive = False
            Else
                EvtFilterAllActive = True
            End If

            EvtFilterString = ""
            For i = 1 To 5
                If i > 1 Then EvtFilterString = EvtFilterString & ","
                ' CInt(True) is -1 in VB, so Math.Abs turns each flag into 1 or 0.
                EvtFilterString = EvtFilterString & CStr(Math.Abs(CInt(erLogOk(i))))
            Next i
            Get_EventFilterData = True

        End If

    End Function

    ''' <summary>
    ''' Turns the retention period in months (S2) into the cut-off MaxDeleteDate, using 30 days per
    ''' month and the database server's clock, and writes a summary into lblInfo. It returns False
    ''' if S2 or the date query cannot be read.
    ''' </summary>
    Private Function Get_MaxDeleteDate() As Boolean

        Dim noData As Boolean
        Dim xlbl, xmsg, xx As String
        Dim nDays, yy, mm, dd As Integer

        EVT.MaxListMonths = EVT.valI(EVT.Read_VarConfig("S2", noData))
        If Not noData Then
            '----- GetDeleteDate ---------
            If EVT.MaxListMonths < 0 Then EVT.MaxListMonths = 3
            If EVT.MaxListMonths > 24 Then EVT.MaxListMonths = 24

            nDays = EVT.MaxListMonths * 30
            ' Each backend needs its own date arithmetic, and the FBSQL query needs a FROM table,
            ' hence rdb$database.
            If DATABASE.USE_MSSQL Then
                xx = EVT.Get_Field("", USINGX.using1I("current_timestamp - #", nDays), "", noData)
            ElseIf DATABASE.USE_FBSQL Then
                xx = EVT.Get_Field("rdb$database", USINGX.using1I("current_timestamp - #", nDays), "", noData)
            Else
                xx = EVT.Get_Field("", USINGX.using1I("date(now(*) - #)", nDays), "", noData)
            End If

            If Not noData Then
                ' Assumes the returned value starts with "yyyy-mm-dd", so year, month and day are
                ' cut from positions 1, 6 and 9.
                yy = EVT.valI(Mid(xx, 1, 4))
                mm = EVT.valI(Mid(xx, 6, 2))
                dd = EVT.valI(Mid(xx, 9, 2))
                ' With zero months the cut-off is today at the start of the current hour, taken
                ' from the local TimeString (e.g. "14:37:05" gives "14:00:00"). Otherwise it is
                ' midnight at the start of the computed day.
                If nDays = 0 Then
                    MaxDeleteDate = Mid(xx, 1, 10) & " " & Mid(TimeString, 1, 2) & ":00:00"
                Else
                    MaxDeleteDate = Mid(xx, 1, 10) & " 00:00:00"
                End If

                ' Rebuilds the date as dd.mm.yyyy plus the "hh:mm" part (characters 12 to 16 of
                ' MaxDeleteDate) for display.
                xx = EVT.str0(dd, 2) & "." & EVT.str0(mm, 2) & "." & yy & " " & Mid(MaxDeleteDate, 12, 5)
                xlbl = USINGX.using1S(EVT.lg(2), xx)
                xmsg = "(" & USINGX.using1S(EVT.lg(3), EvtFilterString) & ")"
                xlbl = xlbl & VB.vbCrLf & VB.vbCrLf & xmsg
                If EvtFilterAllActive Then
                    xmsg = "(" & EVT.lg(4) & ")"
                    xlbl = xlbl & VB.vbCrLf & xmsg
                End If
                lblInfo.Text = xlbl
                Get_MaxDeleteDate = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Lets the user choose where a new, empty evt5 database should be created, then copies the
    ''' template EVT5_DB0 from AppDir there and stores the directory under C5. It returns the new
    ''' full path, or "" on cancel, when the user declines, or after a copy error.
    ''' </summary>
    Private Function EvtDbNew() As String
        Dim xmsg, xx, xfilter As String
        Dim xpath, xPath0, xPath1 As String

        cDlg1Save.Title = EVT.lg(5) & " ..."
        xfilter = "# (" & EVT.EVT5_DB & ")|" & EVT.EVT5_DB
        cDlg1Save.Filter = USINGX.using1S(xfilter, EVT.lg(6))
        ' Existing files are rejected in the loop below instead, because overwriting is not
        ' allowed.
        cDlg1Save.OverwritePrompt = False           'Do check ourselves
        cDlg1Save.CheckPathExists = True
        cDlg1Save.RestoreDirectory = True

        cDlg1Save.FileName = EVT.EVT5_DB
        cDlg1Save.InitialDirectory = EVT.Extract_Pathname(EvtDbPath)
        If cDlg1Save.InitialDirectory = "" Then cDlg1Save.InitialDirectory = EVT.AppDir

        Do
            If cDlg1Save.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                EvtDbNew = ""
                Exit Function
            End If

            ' The chosen file name must end with EVT5_DB. Otherwise the name is reset and the
            ' dialog is shown again.
            xx = VB.Right(cDlg1Save.FileName, Len(EVT.EVT5_DB))
            If Not EVT.StrEqual(xx, EVT.EVT5_DB) Then
                xmsg = USINGX.using1S(EVT.lg(7), EVT.AddChr34(EVT.EVT5_DB))
                EVT.MsgBox1(xmsg, MsgBoxStyle.Exclamation, "")
                cDlg1Save.FileName = EVT.EVT5_DB
            ElseIf Not EVT.FileExists(cDlg1Save.FileName, False) Then
                Exit Do
            Else
                xmsg = USINGX.using1S(EVT.lg(8), EVT.AddChr34(cDlg1Save.FileName)) & VB.Chr(13) & VB.Chr(10)
                xmsg = xmsg & EVT.lg(9)
                EVT.MsgBox1(xmsg, MsgBoxStyle.Information, "")    'Overwrite not possible!
            End If
        Loop

        On Error GoTo 0
        xpath = EVT.Extract_Pathname(cDlg1Save.FileName)
        xmsg = USINGX.using1S(EVT.lg(10), EVT.AddChr34(xpath))
        If EVT.MsgBox1(xmsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
            EvtDbNew = ""
            Exit Function
        End If

        'Copy!
        On Error GoTo CopyErr
        ' FileCopy errors jump to CopyErr, which reports both paths and returns "" without
        ' changing EvtDbPath or C5.
        xPath0 = EVT.AppDir & EVT.EVT5_DB0
        xPath1 = cDlg1Save.FileName
        FileCopy(xPath0, xPath1)
        On Error GoTo 0
        ' Short pause after the copy before the success message is shown.
        EVT.pause(600)
        xmsg = USINGX.using1S(EVT.lg(11), xPath1)
        EVT.MsgBox1(xmsg, MsgBoxStyle.Information, "")
        EvtDbPath = xpath
        EVT.AddBS(EvtDbPath)
        EVT.Write_VarConfig("C5", EVT.AddHk(EvtDbPath), True)
        EvtDbNew = cDlg1Save.FileName
EvtDbNewX:
        Exit Function

CopyErr:
        xmsg = xPath0 & " -> " & xPath1
        EVT.Display_ErrMsg(Err, Me.Name, "EvtDbNew", xmsg, False)
        Resume EvtDbNewX

    End Function

    ''' <summary>
    ''' Browses for an existing evt5 database and accepts only files whose name ends with EVT5_DB.
    ''' The directory is written to C5 right away, before any connection attempt, and the full path
    ''' is returned ("" on cancel).
    ''' </summary>
    Private Function EvtDbSearch() As String
        Dim xmsg, xx, xfilter As String

        cDlg1Open.Title = EVT.lg(12) & " ..."
        xfilter = "# (" & EVT.EVT5_DB & ")|" & EVT.EVT5_DB
        cDlg1Open.Filter = USINGX.using1S(xfilter, EVT.lg(6))
        cDlg1Open.ShowReadOnly = False
        cDlg1Open.CheckFileExists = True
        cDlg1Open.CheckPathExists = True
        cDlg1Open.RestoreDirectory = True

        cDlg1Open.FileName = EVT.EVT5_DB
        cDlg1Open.InitialDirectory = EVT.Extract_Pathname(EvtDbPath)
        If cDlg1Open.InitialDirectory = "" Then cDlg1Open.InitialDirectory = EVT.AppDir

        Do
            If cDlg1Open.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                EvtDbSearch = ""
                Exit Function
            End If

            xx = VB.Right(cDlg1Open.FileName, Len(EVT.EVT5_DB))
            If EVT.StrEqual(xx, EVT.EVT5_DB) Then Exit Do

            xmsg = USINGX.using1S(EVT.lg(7), EVT.AddChr34(EVT.EVT5_DB))
            EVT.MsgBox1(xmsg, MsgBoxStyle.Exclamation, "")
            cDlg1Open.FileName = EVT.EVT5_DB
        Loop

        'Set new evt5-database path
        EvtDbPath = EVT.Extract_Pathname(cDlg1Open.FileName)
        EVT.AddBS(EvtDbPath)
        EVT.Write_VarConfig("C5", EVT.AddHk(EvtDbPath), True)
        EvtDbSearch = cDlg1Open.FileName

    End Function

    ''' <summary>
    ''' Looks up the SystemDatum of the rows with EvtMinLfdnr and EvtMaxLfdnr and keeps only the
    ''' date part as an integer. It must run after EvtGetMinMaxLfdnr; a zero EvtMinLfdnr means evt5
    ''' is empty, so both dates become 0.
    ''' </summary>
    Private Function EvtGetMinMaxSysDate() As Boolean

        'This is a very simple ODBC solution
        ' LfdNr, SystemDatum

        Dim table, xSysdatum, xwhere, xgroup, xorder As String
        Dim Record(,) As String
        Dim maxrec, maxcol, r As Integer
        Dim MoreDataAvailable, DataTruncated As Boolean

        If EvtMinLfdnr = 0 Then
            EvtMinSysDate = 0
            EvtMaxSysDate = 0
            EvtGetMinMaxSysDate = True
            Exit Function
        End If

        table = "quadalin.Ereignisse"                          'n70430W
        xSysdatum = "SystemDatum"
        xwhere = "LfdNr=" & EvtMinLfdnr
        xgroup = ""
        xorder = ""

        maxrec = 1
        maxcol = 1
        ' A single row with one column is enough, and the same buffer is reused for the second
        ' query.
        ReDim Record(maxrec, maxcol)

        If Not SelectRecordsFromTable(table, xSysdatum, xwhere, xgroup, xorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then Exit Function
        If r = 0 Then
            EvtMinSysDate = 0
        Else
            EvtMinSysDate = EVT.DateDbToInt32(Mid(Record(1, 1), 1, 10))
        End If

        xwhere = "LfdNr=" & EvtMaxLfdnr
        If Not SelectRecordsFromTable(table, xSysdatum, xwhere, xgroup, xorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then Exit Function
        If r = 0 Then
            EvtMaxSysDate = 0
        Else
            EvtMaxSysDate = EVT.DateDbToInt32(Mid(Record(1, 1), 1, 10))
        End If

        Record = Nothing
        EvtGetMinMaxSysDate = True

    End Function

    ''' <summary>
    ''' Copies event descriptions from the source Ereignis_Nummern table into evt5 for every number
    ''' that has an xLogNr group but no evt5 row yet. It returns False if the initial count or any
    ''' read, insert or commit fails.
    ''' </summary>
    Private Function EvtGetEventDesc() As Boolean

        Dim xstable, xsnr, xwhere, xgroup, xorder As String
        Dim x, log, id As Integer
        ' Declared locally, so here it marks which numbers already exist in evt5 and leaves the
        ' form-level filter untouched.
        Dim EventExportOk(EV319) As Boolean

        Dim r, maxrec, maxcol As Integer
        Dim Record(,) As String

        Dim xfields As String
        Dim MoreDataAvailable As Boolean
        Dim noData, DataTruncated As Boolean

        xstable = "quadalin.Ereignis_Nummern"
        xsnr = "EreignisNr"
        xwhere = ""
        xgroup = ""
        xorder = "EreignisNr"

        If SelectCountFromTable(xstable, xwhere, maxrec) Then
            If maxrec > 0 Then
                maxcol = 1
                ReDim Record(maxrec, maxcol)
                If Not SelectRecordsFromTable(xstable, xsnr, xwhere, xgroup, xorder, maxrec, maxcol, Record, x, MoreDataAvailable, DataTruncated) Then Exit Function

                For r = 1 To x
                    log = EVT.valI(Record(r, 1))
                    ' Stored numbers outside 0..EV319 are ignored, which protects the array index.
                    If Not (log < 0 Or log > EV319) Then EventExportOk(log) = True
                Next r
                Record = Nothing
            End If

            For log = 0 To UBound(EVT.xLogNr)
                If EVT.xLogNr(log) >= 0 Then
                    If Not EventExportOk(log) Then
                        ' Each missing number switches to the source connection to read the full
                        ' row and then back to evt5 to insert it. The caller therefore reselects
                        ' "Els4ExportCon" afterwards.
                        If Not SetDbConnection("Els4ExportCon") Then Exit Function    'Select ELS
                        xsnr = "*"
                        xwhere = "where EreignisNr=" & log

                        maxrec = 1                                  'n70435W
                        maxcol = 13
                        ReDim Record(maxrec, maxcol)
                        If Not EVT.ReadXRowsXFields(xstable, xsnr, xwhere, "", maxcol, maxrec, Record, 100, noData, x, MoreDataAvailable) Then Exit Function

                        If Not noData Then  'Record ist vorhanden
                            xfields = EVT.AddHk(Record(1, 1))
                            For id = 2 To maxcol
                                ' The insert has no column list, so the 13 values must stay in
                                ' table order. Column 12 goes through Convert_DateTime; the other
                                ' columns are quoted or written as NULL.
                                If id = 12 Then
                                    xfields = xfields & "," & DATABASE.Convert_DateTime(Record(1, id))
                                Else
                                    xfields = xfields & "," & EVT.EncloseOrNull(Record(1, id))
                                End If
                            Next
                            Record = Nothing

                            If Not SetDbConnection(EVT5X_CON) Then Exit Function          'Select ODBC:evt5
                            If Not InsertIntoTable(xstable, xfields, 0, noData) Then Exit Function

                            ' Commits after each inserted description, so rows copied before a
                            ' later failure are kept.
                            If Not CommitCommand() Then Exit Function
                        End If
                    End If
                End If
            Next log

            EvtGetEventDesc = True

        End If

    End Function

    ''' <summary>
    ''' Reads min(LfdNr) and then max(LfdNr) from evt5 Ereignisse into EvtMinLfdnr and EvtMaxLfdnr.
    ''' If the first query returns no row, both are set to 0 and the max query is skipped.
    ''' </summary>
    Private Function EvtGetMinMaxLfdnr() As Boolean

        'This is a very simple ODBC solution
        ' LfdNr interpret as INTEGER

        Dim table, xmaxmin, xwhere, xgroup, xorder As String
        Dim maxcol, r As Integer
        Dim noData, IgnoreRetDone As Boolean

        table = "quadalin.Ereignisse"
        xmaxmin = "min(LfdNr)"
        xwhere = ""
        xgroup = ""
        xorder = ""

        Dim Record(,) As String
        Dim maxrec As Integer = 1
        maxcol = maxrec
        ReDim Record(maxrec, maxcol)
        If Not SelectRecordsFromTable(table, xmaxmin, xwhere, xgroup, xorder, maxrec, maxcol, Record, r, IgnoreRetDone, noData) Then Exit Function

        If r = 0 Then
            EvtMinLfdnr = 0
            EvtMaxLfdnr = 0
            EvtGetMinMaxLfdnr = True
            Exit Function
        End If
        EvtMinLfdnr = EVT.valI(Record(1, 1))

        xmaxmin = "max(LfdNr)"
        If Not SelectRecordsFromTable(table, xmaxmin, xwhere, xgroup, xorder, maxrec, maxcol, Record, r, IgnoreRetDone, noData) Then Exit Function
        If r = 0 Then
            EvtMaxLfdnr = 0
        Else
            EvtMaxLfdnr = EVT.valI(Record(1, 1))
        End If
        Record = Nothing
        EvtGetMinMaxLfdnr = True

    End Function


    ''' <summary>
    ''' Ensures evt5 holds an EVT_Config row and loads EvtEreigCnt and KUNDEN_NAME from it. A
    ''' missing row is created with the current ANLAGEN_NR and a count of 0, then committed. An
    ''' existing row must carry ANLAGEN_NR or ANLAGEN_NR_ALT; on a mismatch the function returns
    ''' False and cmdOk_Click aborts.
    ''' </summary>
    Private Function EvtHandleEvtConfig() As Boolean

        Dim xstable As String
        Dim xstxt As String
        Dim xswhere As String
        Dim xsgroup As String
        Dim xsorder As String
        Dim maxrec, maxcol As Integer
        Dim r As Integer
        Dim MoreDataAvailable, IgnoreRetDone, DataTruncated As Boolean
        Dim flag As Boolean

        xstable = "quadalin.EVT_Config"
        xsgroup = ""
        xswhere = ""
        xsorder = ""
        xstxt = "AnlagenNr,EreigCnt,Kunden_Name"

        Dim rec, Record(,) As String
        maxrec = 1
        maxcol = 3
        ReDim Record(maxrec, maxcol)

        If Not SelectRecordsFromTable(xstable, xstxt, xswhere, xsgroup, xsorder, maxrec, maxcol, Record, r, _
            MoreDataAvailable, DataTruncated) Then Exit Function

        If r = 0 Then
            Record = Nothing
            rec = CStr(EVT.ANLAGEN_NR) & ",0," & EVT.AddHk(EVT.KUNDEN_NAME)
            flag = InsertIntoTable(xstable, rec, 0, IgnoreRetDone)
            If flag Then flag = CommitCommand()

            EvtEreigCnt = 0
            EvtHandleEvtConfig = flag
        Else
            ' Only the first row is examined, even if the table holds more than one.
            flag = Record(1, 1) = CStr(EVT.ANLAGEN_NR)
            If Not flag Then
                flag = Record(1, 1) = CStr(EVT.ANLAGEN_NR_ALT)
                If Not flag Then
                    EVT.MsgBoxDbg(USINGX.using2S(EVT.lg(13), Record(1, 1), CStr(EVT.ANLAGEN_NR)), MsgBoxStyle.Exclamation, "")
                End If
            End If
            ' These values are loaded even when the number check failed, so KUNDEN_NAME is
            ' overwritten with the evt5 value in both cases.
            EvtEreigCnt = EVT.valI(Record(1, 2))
            EVT.KUNDEN_NAME = Record(1, 3)
            Record = Nothing
            EvtHandleEvtConfig = flag
        End If

    End Function

    ''' <summary>
    ''' Reads one column of Device_OtherData for a device and reader index. An empty value is
    ''' replaced by DefaultValue. It returns False only when Get_Field reports failure, so "no row"
    ''' and "empty column" both end up as DefaultValue.
    ''' </summary>
    Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, ByRef xdata As String, ByVal DefaultValue As String) As Boolean

        Dim table, xwhere As String
        Dim noData As Boolean

        table = "quadalin.Device_OtherData"
        xwhere = "where (DeviceNr=" & DeviceNr & " and LeserIdx=" & LeserIdx & ")"
        xdata = EVT.Get_Field(table, xfield, xwhere, noData)
        If noData Then Exit Function

        If xdata = "" Then xdata = DefaultValue
        Get_DeviceOtherData = True

    End Function

    ''' <summary>
    ''' Brings the evt5 Devices row for the current DeviceNr in line with the event's device fields.
    ''' A missing row is inserted, a row that differs in any of the four columns is updated, and a
    ''' matching row is left alone. Device number 0 is skipped.
    ''' </summary>
    Private Function EvtHandleDevices() As Boolean

        Dim xstable As String
        Dim xstxt As String
        Dim xswhere As String
        Dim xsgroup As String
        Dim xsorder As String
        Dim xSet As String

        Dim r, maxrec, maxcol As Integer
        Dim MoreDataAvailable, IgnoreRetDone, DataTruncated As Boolean

        If EVT.valI(DeviceNr) = 0 Then
            EvtHandleDevices = True
            Exit Function
        End If

        xstable = "quadalin.Devices"
        xsgroup = ""
        xswhere = "DeviceNr=" & DeviceNr
        xsorder = ""
        xstxt = "DeviceTyp,LeserNr,Beschreibung,MandantNr"
        maxrec = 1
        maxcol = 4

        Dim Record(,) As String
        ReDim Record(maxrec, maxcol)
        If Not SelectRecordsFromTable(xstable, xstxt, xswhere, xsgroup, xsorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then Exit Function

        If r = 0 Then
            Record = Nothing
            xstxt = DeviceNr & "," & EVT.AddHk(DeviceTyp) & "," & EVT.EncloseOrNull(LeserNr) & ","
            xstxt = xstxt & EVT.AddHk(DeviceDesc) & "," & MandantNr
            ' If the insert returns the tolerated code -194, the MandantNr row is inserted into
            ' Mandanten first and the device insert is retried once.
            EvtHandleDevices = InsertIntoTable(xstable, xstxt, -194, IgnoreRetDone)
            If EvtHandleDevices And IgnoreRetDone Then
                EvtHandleDevices = InsertIntoTable("quadalin.Mandanten", MandantNr, 0, IgnoreRetDone)
                If EvtHandleDevices Then
                    EvtHandleDevices = InsertIntoTable(xstable, xstxt, 0, IgnoreRetDone)
                End If
            End If
        Else
            ' The comparisons are chained, so the first mismatching column ends the check and
            ' leads to a full update of all four columns.
            EvtHandleDevices = Record(1, 1) = DeviceTyp
            If EvtHandleDevices Then
                EvtHandleDevices = Record(1, 2) = LeserNr
            End If
            If EvtHandleDevices Then
                EvtHandleDevices = Record(1, 3) = DeviceDesc
            End If
            If EvtHandleDevices Then
                EvtHandleDevices = Record(1, 4) = MandantNr
            End If
            Record = Nothing
            ' All four columns matched, so the function returns True without writing anything.
            If EvtHandleDevices Then Exit Function
            xSet = "DeviceTyp=" & EVT.AddHk(DeviceTyp) & ","
            xSet = xSet & "LeserNr=" & EVT.EncloseOrNull(LeserNr) & ","
            xSet = xSet & "Beschreibung=" & EVT.AddHk(DeviceDesc) & ","
            xSet = xSet & "MandantNr=" & MandantNr
            EvtHandleDevices = UpdateTable(xstable, xSet, xswhere, 0, IgnoreRetDone)
        End If

    End Function

    ''' <summary>
    ''' Finds or creates the evt5 Ereignis_Infos row for this card (StammNr, KartenNr, EreignisInfo,
    ''' MandantNr) and sets EreignisInfoNr to its evt5 number, so evt5 does not reuse the source
    ''' numbering. A matching row only gets its EreignisDatum moved forward.
    ''' </summary>
    Private Function EvtHandleEreignisInfos() As Boolean

        Dim xstable, xstxt, xswhere As String
        Dim xsgroup, xsorder, xSet As String
        Dim r, maxrec, maxcol As Integer
        Dim MoreDataAvailable, IgnoreRetDone, DataTruncated As Boolean
        Dim xddate As String
        Dim ymax As Integer

        xstable = "quadalin.Ereignis_Infos"
        xsgroup = ""
        xswhere = "StammNr=" & StammNr & " and KartenNr=" & EVT.AddHk(KartenNr)
        xswhere = xswhere & " and EreignisInfo=" & EVT.AddHk(EreignisInfo)
        ' Source number "0" also matches infos stored under MandantNr 0 as well as the event's own
        ' MandantNr.
        If EreignisInfoNr = "0" Then
            xswhere = xswhere & USINGX.using1S(" and MandantNr in (0,#)", MandantNr)
        Else
            xswhere = xswhere & " and MandantNr=" & MandantNr
        End If
        xsorder = ""
        xstxt = "EreignisDatum,EreignisInfoNr"
        maxrec = 1
        maxcol = 2

        Dim Record(,) As String
        ReDim Record(maxrec, maxcol)
        If Not SelectRecordsFromTable(xstable, xstxt, xswhere, xsgroup, xsorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then GoTo EvtHandleNfoErr

        If r = 0 Then
            xstxt = "max(EreignisInfoNr)"
            xswhere = ""
            maxrec = 1
            maxcol = 1
            ReDim Record(maxrec, maxcol)
            If Not SelectRecordsFromTable(xstable, xstxt, xswhere, xsgroup, xsorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then GoTo EvtHandleNfoErr

            ' New infos get evt5's highest number plus one, e.g. max 41 gives 42.
            ymax = EVT.valI(Record(1, 1)) + 1
            EreignisInfoNr = CStr(ymax)
            xSet = EreignisInfoNr & "," & DATABASE.Convert_DateTime(EreignisDatum) & "," & StammNr & "," & EVT.AddHk(KartenNr) & ","
            xSet = xSet & EVT.AddHk(EreignisInfo) & "," & MandantNr
            If Not InsertIntoTable(xstable, xSet, -194, IgnoreRetDone) Then GoTo EvtHandleNfoErr

            ' The first insert succeeded without the tolerated -194 code. Otherwise the Mandanten
            ' row is added and the insert is repeated, as in EvtHandleDevices.
            If Not IgnoreRetDone Then GoTo EvtHndlNfoOk

            If Not InsertIntoTable("quadalin.Mandanten", MandantNr, 0, IgnoreRetDone) Then GoTo EvtHandleNfoErr

            If InsertIntoTable(xstable, xSet, 0, IgnoreRetDone) Then GoTo EvtHndlNfoOk

            GoTo EvtHandleNfoErr
        Else
            ' Adopts the number already used in evt5 so that the link row and the event row refer
            ' to it.
            If Record(1, 2) <> EreignisInfoNr Then
                ymax = EVT.valI(Record(1, 2))
                EreignisInfoNr = CStr(ymax)
            End If
            'Es wird maximal 1 wert zurückgegeben !
            '------- handle it ----
            xswhere = "EreignisInfoNr=" & EreignisInfoNr

            xddate = DATABASE.Convert_DateTime(EreignisDatum)
            ' Only a stored date older than this event's date is overwritten, so the row keeps the
            ' latest date seen. An empty stored date is updated unconditionally.
            If Record(1, 1) <> "" Then xswhere = xswhere & " and EreignisDatum < " & xddate
            xSet = "EreignisDatum=" & xddate
            If Not UpdateTable(xstable, xSet, xswhere, 100, IgnoreRetDone) Then GoTo EvtHandleNfoErr

        End If

' Success falls through into the cleanup label, so both paths release Record. Only paths passing
' this line return True.
EvtHndlNfoOk:
        EvtHandleEreignisInfos = True

EvtHandleNfoErr:
        Record = Nothing

    End Function

    ''' <summary>
    ''' Ensures evt5 has the link row (EreignisInfoNr, DeviceNr). It must run after
    ''' EvtHandleEreignisInfos because it uses the possibly renumbered EreignisInfoNr. Device 0 and
    ''' an existing link both return True.
    ''' </summary>
    Private Function EvtHandleEreignisInfoDevices() As Boolean

        Dim xstable, xstxt, xswhere As String
        Dim xsgroup, xsorder As String

        Dim r, maxrec, maxcol As Integer
        Dim MoreDataAvailable, IgnoreRetDone, DataTruncated As Boolean

        If EVT.valI(DeviceNr) = 0 Then
            EvtHandleEreignisInfoDevices = True
            Exit Function
        End If

        xstable = "quadalin.Ereignis_Info_Devices"
        xsgroup = ""
        xswhere = "DeviceNr=" & DeviceNr & " and EreignisInfoNr=" & EreignisInfoNr
        xsorder = ""
        xstxt = "EreignisInfoNr"
        maxrec = 1
        maxcol = 1

        Dim Record(,) As String
        ReDim Record(maxrec, maxcol)
        If Not SelectRecordsFromTable(xstable, xstxt, xswhere, xsgroup, xsorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then GoTo EvtHandleNfoDeviceErr


        If r <> 0 Then
            EvtHandleEreignisInfoDevices = True
            GoTo EvtHandleNfoDeviceErr
        End If

        xstxt = EreignisInfoNr & "," & DeviceNr
        EvtHandleEreignisInfoDevices = InsertIntoTable(xstable, xstxt, 0, IgnoreRetDone)

EvtHandleNfoDeviceErr:
        Record = Nothing

    End Function

    ''' <summary>
    ''' The insert uses 17 positional values in evt5 column order: LfdNr, the two dates, EreignisNr,
    ''' EreignisLogNr, five device fields, StammNr, two transponder fields, KartenNr,
    ''' EreignisInfoNr, ZE_Buchung and MandantNr. The code -193 is tolerated so that an event copied
    ''' in an earlier, partly failed run can be recognised.
    ''' </summary>
    Private Function EvtHandleEreignisse(ByRef ExportCount As Integer, ByRef DuplicateCount As Integer) As Boolean

        'inserts a new row in the evt5:Ereignisse table and increases
        'the ExportCount if the event is successfully stored

        Dim xTable, xSet, xStext, xwhere, xgroup, xorder As String
        Dim Record(,) As String
        Dim reason_str As String
        Dim r, maxrec, maxcol As Integer
        Dim MoreDataAvailable, IgnoreRetDone, DataTruncated As Boolean

        xTable = "quadalin.Ereignisse"
        xSet = LfdNr & "," & DATABASE.Convert_DateTime(SystemDatum) & ","
        xSet = xSet & DATABASE.Convert_DateTime(EreignisDatum) & ","
        xSet = xSet & EreignisNr & "," & EreignisLogNr & ","
        xSet = xSet & DeviceNr & "," & EVT.AddHk(DeviceTyp) & "," & EVT.AddHk(DeviceSerienNr) & ","
        xSet = xSet & EVT.EncloseOrNull(LeserNr) & "," & EVT.EncloseOrNull(DeviceDesc) & ","
        xSet = xSet & StammNr & "," & EVT.AddHk(TransponderTyp) & "," & EVT.AddHk(TransponderSNr) & ","
        xSet = xSet & EVT.EncloseOrNull(KartenNr) & "," & EreignisInfoNr & ","
        xSet = xSet & ZE_Buchung & "," & MandantNr

        If InsertIntoTable(xTable, xSet, -193, IgnoreRetDone) Then
            ' The insert hit -193, so the stored row with the same LfdNr is read back and compared
            ' with the new data.
            If IgnoreRetDone Then

                xStext = "SystemDatum,EreignisDatum,EreignisNr,EreignisInfoNr"
                xwhere = "LfdNr=" & LfdNr
                xgroup = ""
                xorder = ""

                maxrec = 1
                maxcol = 4
                ReDim Record(maxrec, maxcol)

                ' Dates are compared on their first 19 characters ("yyyy-mm-dd hh:mm:ss"), so
                ' differences after the seconds are ignored. A full match counts as a duplicate
                ' and returns True; any difference is reported and returns False.
                If Not SelectRecordsFromTable(xTable, xStext, xwhere, xgroup, xorder, maxrec, maxcol, Record, r, MoreDataAvailable, DataTruncated) Then GoTo EvtHandleReEvtErr


                'Compare the stored record with the new one
                If Mid(Record(1, 1), 1, 19) = Mid(SystemDatum, 1, 19) AndAlso _
                    Mid(Record(1, 2), 1, 19) = Mid(EreignisDatum, 1, 19) AndAlso _
                        Record(1, 3) = EreignisNr AndAlso _
                            Record(1, 4) = EreignisInfoNr Then

                    Record = Nothing

                    DuplicateCount = DuplicateCount + 1
                    EvtHandleEreignisse = True
                Else
                    Record = Nothing
                    reason_str = "Data error between tables: [els5]Ereignisse and [evt5]Ereignisse.!"
                    lblInfo.Text = reason_str
                    EVT.MsgBoxDbg(reason_str, MsgBoxStyle.Exclamation, "")
                    ' In automatic mode the message is held on screen for two seconds before the
                    ' export is aborted.
                    If EVT.DO_AUTOMODE Then EVT.pause(2000)
                    GoTo EvtHandleReEvtErr
                End If
            Else
                xTable = "quadalin.EVT_Config"
                xStext = ""
                ' The empty where clause updates every EVT_Config row. ExportCount grows only
                ' here, so duplicates are not counted as exported.
                xSet = "EreigCnt = EreigCnt + 1"
                If UpdateTable(xTable, xSet, xStext, 0, IgnoreRetDone) Then
                    ExportCount = ExportCount + 1
                    EvtHandleEreignisse = True
                End If
            End If
        End If

EvtHandleReEvtErr:
        Record = Nothing

    End Function

    ''' <summary>
    ''' Connects the sqlany object and returns True on success. Errors are caught: a 10000 error
    ''' whose Source text equals IgnoreRet sets IgnoreRetDone but still returns False. Source "-103"
    ''' adds a localized hint; every other error shows a message.
    ''' </summary>
    Private Function ConnectDatabase(ByVal xDb As String, ByVal xCon As String, _
                                     ByVal xName As String, ByVal xCode As String, _
                                     ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean

        Dim xsrc, xdescr As String
        Dim nmb As Integer
        IgnoreRetDone = False
        On Error GoTo ErrHandler
        sqlany.Connect(xDb, xCon, xName, xCode)
        ConnectDatabase = True

ConnectDbX:
        Exit Function

ErrHandler:
        ' Only the low 16 bits of the error number are compared, e.g. &H80042710 And &HFFFF =
        ' &H2710 = 10000.
        nmb = Err.Number And 65535
        xsrc = Err.Source
        xdescr = Err.Description

        If nmb = 10000 Then
            Select Case xsrc
                Case CStr(IgnoreRet) : IgnoreRetDone = True
                    Resume ConnectDbX
                Case "-103"
                    xdescr = VB.vbCrLf & EVT.lg(14)
            End Select
        End If
        EVT.MsgBoxDbg(xDb & VB.vbCrLf & "Connect database failed." & VB.vbCrLf & xdescr, MsgBoxStyle.Exclamation, "")
        Resume ConnectDbX

    End Function

    ''' <summary>
    ''' Closes the evt5 connection through whichever backend opened it. For the DATABASE backends a
    ''' successful disconnect marks "Els4ExportCon" as active; the sqlany branch leaves
    ''' ActiveDbConnection unchanged.
    ''' </summary>
    Private Function DisconnectDatabase(ByVal CONName As String) As Boolean

        If USE_FBSQLEVT Then
            If DATABASE.EvtDisconnectQuadalin(CONName) Then
                ActiveDbConnection = "Els4ExportCon" 'after EvtDisconnectQuadalin
                Return True
            End If
            Return False

        ElseIf ConnectEVT5_ODBC Then
            If DATABASE.EvtDisconnectQuadalin(CONName) Then
                ActiveDbConnection = "Els4ExportCon" 'after EvtDisconnectQuadalin
                Return True
            End If
            Return False

        Else
            On Error GoTo ErrHandler
            sqlany.Disconnect(CONName)
            DisconnectDatabase = True
DisconnectDbX:
            Exit Function

ErrHandler:
            EVT.MsgBoxDbg("Disconnect database failed." & VB.vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
            Resume DisconnectDbX
        End If

    End Function

    ''' <summary>
    ''' Returns the row count through xcount. The DATABASE branch passes xwhere unchanged to
    ''' Get_Result, so it must already be a complete clause or empty.
    ''' </summary>
    Private Function SelectCountFromTable(ByVal xtable As String, ByVal xwhere As String, ByRef xcount As Integer) As Boolean

        Dim failed As Boolean
        Dim xmsg As String

        If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
            xcount = EVT.Get_Result(xtable, "count(*)", xwhere, failed)
            Return Not failed
        Else
            On Error GoTo ErrHandler
            xcount = sqlany.SelectCount(xtable, xwhere)
            SelectCountFromTable = True
        End If

SelectCountFromX:

        Exit Function
ErrHandler:

        xmsg = "<select count(*) from " & xtable
        If xwhere = "" Then
            xmsg = xmsg & ">"
        Else
            xmsg = xmsg & " where " & xwhere & ">"
        End If

        EVT.MsgBoxDbg("Select command failed." & VB.vbCrLf & Err.Description & VB.vbCrLf & VB.vbCrLf & xmsg, MsgBoxStyle.Exclamation, "")
        Resume SelectCountFromX

    End Function

    ''' <summary>
    ''' Callers pass bare where and order texts. For the DATABASE backends the "where " and "order
    ''' by " keywords are added here because ReadXRowsXFields expects full clauses, and xgroup is
    ''' not used. The number of rows read comes back in xcount, and DataTruncated is set only by the
    ''' sqlany branch.
    ''' </summary>
    Private Function SelectRecordsFromTable(ByVal xtable As String, ByVal xfield As String, _
                                            ByVal xwhere As String, ByVal xgroup As String, _
                                            ByVal xorder As String, ByVal maxrec As Integer, _
                                            ByVal maxcol As Integer, ByRef xRecord(,) As String, _
                                            ByRef xcount As Integer, ByRef MoreDataAvailable As Boolean, _
                                            ByRef DataTruncated As Boolean) As Boolean

        Dim gotMoreDataAvailable As Boolean
        Dim DataAvailCount As Integer
        Dim rest As String

        If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then           'EVT FBSQL STORE or ODBC
            rest = xwhere
            If rest <> "" Then
                ' xwhere and xorder are ByVal, so adding the keywords does not change the caller's
                ' strings.
                xwhere = "where " & rest
            End If
            rest = xorder
            If rest <> "" Then
                xorder = "order by " & rest
            End If

            SelectRecordsFromTable = EVT.ReadXRowsXFields(xtable, xfield, xwhere, xorder, _
                                                          maxcol, maxrec, xRecord, 100, _
                                                          gotMoreDataAvailable, DataAvailCount, _
                                                          MoreDataAvailable)
            xcount = DataAvailCount


        Else
            On Error GoTo ErrHandler
            xcount = sqlany.SelectRecords(xtable, xfield, xwhere, xgroup, xorder, _
                                                  maxrec, maxcol, xRecord, _
                                                  MoreDataAvailable, DataTruncated)

            SelectRecordsFromTable = True
        End If

SelRec2X:
        Exit Function
ErrHandler:

        ' Only the sqlany branch can reach this handler, so xwhere is still bare and needs its
        ' keyword for the message.
        rest = "<select " & xfield & " from " & xtable
        If xwhere = "" Then
            rest = rest & ">"
        Else
            rest = rest & " where " & xwhere & ">"
        End If

        EVT.MsgBoxDbg("Select command failed." & VB.vbCrLf & Err.Description & VB.vbCrLf & VB.vbCrLf & rest, MsgBoxStyle.Exclamation, "")
        Resume SelRec2X

    End Function

    ''' <summary>
    ''' Inserts one row from a positional value list. The IgnoreRet code is passed through so
    ''' callers can detect a specific failure in IgnoreRetDone and react, as the device, info and
    ''' event handlers do.
    ''' </summary>
    Private Function InsertIntoTable(ByVal xtable As String, ByVal xvalues As String, _
                                            ByVal IgnoreRet As Integer, _
                                            ByRef IgnoreRetDone As Boolean) As Boolean

        Dim xsql As String

        If USE_FBSQLEVT Then
            ' On Firebird the table name goes through Remove_QuadaLin; ODBC keeps the qualified
            ' name.
            xsql = "insert into " & DATABASE.Remove_QuadaLin(xtable) & " values (" & xvalues & ")"
            InsertIntoTable = DATABASE.SQL_ExecInsertStatement("", "", xsql, IgnoreRet, IgnoreRetDone, "", -1, False)

        ElseIf ConnectEVT5_ODBC Then
            xsql = "insert into " & xtable & " values (" & xvalues & ")"
            InsertIntoTable = DATABASE.SQL_ExecInsertStatement("", "", xsql, IgnoreRet, IgnoreRetDone, "", -1, False)

        Else
            On Error GoTo ErrHandler
            sqlany.Insert(xtable, xvalues, IgnoreRet, IgnoreRetDone)
            InsertIntoTable = True
        End If

InsertIntoTblX:
        Exit Function
ErrHandler:

        EVT.MsgBoxDbg("Insert command failed." & VB.vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume InsertIntoTblX

    End Function

    ''' <summary>
    ''' Builds an UPDATE statement. An empty xwhere updates every row of the table, which
    ''' EvtHandleEreignisse relies on for EVT_Config.
    ''' </summary>
    Private Function UpdateTable(ByVal xtable As String, ByVal xset As String, _
                                           ByVal xwhere As String, _
                                           ByVal IgnoreRet As Integer, _
                                           ByRef IgnoreRetDone As Boolean) As Boolean

        Dim xsql As String

        If USE_FBSQLEVT Then
            xsql = "update " & DATABASE.Remove_QuadaLin(xtable) & " set " & xset
            If xwhere <> "" Then
                xsql = xsql & " where " & xwhere
            End If
            UpdateTable = DATABASE.SQL_ExecUpdateStatement("", "", "", xsql, IgnoreRet, IgnoreRetDone, "", -1, False)

        ElseIf ConnectEVT5_ODBC Then
            xsql = "update " & xtable & " set " & xset
            If xwhere <> "" Then
                xsql = xsql & " where " & xwhere
            End If
            UpdateTable = DATABASE.SQL_ExecUpdateStatement("", "", "", xsql, IgnoreRet, IgnoreRetDone, "", -1, False)

        Else
            On Error GoTo ErrHandler
            sqlany.xUpdate(xtable, xset, xwhere, IgnoreRet, IgnoreRetDone)
            UpdateTable = True
        End If

UpdTblX:
        Exit Function
ErrHandler:

        EVT.MsgBoxDbg("Update command failed." & VB.vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume UpdTblX

    End Function

    ''' <summary>
    ''' Only the sqlany backend executes anything here; with either DATABASE backend the function
    ''' returns False. SetDbConnection calls it only for the sqlany case.
    ''' </summary>
    Private Function ExecuteSQLCmd(ByVal SQLcmd As String) As Boolean

        Dim noData As Boolean

        If (Not USE_FBSQLEVT) AndAlso (Not ConnectEVT5_ODBC) Then

            On Error GoTo ErrHandler
            sqlany.ExecuteSQLCmd(SQLcmd, False, 0, noData)
            ExecuteSQLCmd = True

ExecSqlCmdX:
            Exit Function

ErrHandler:
            EVT.MsgBoxDbg("ExecuteSQLCmd failed." & VB.vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
            Resume ExecSqlCmdX

        End If
    End Function

    ''' <summary>
    ''' Commits on the evt5 backend in use. With DATABASE this commits whatever connection is
    ''' currently selected, so callers switch to evt5 first.
    ''' </summary>
    Private Function CommitCommand() As Boolean
        If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
            Return DATABASE.Commit()
        Else
            On Error GoTo ErrHandler
            sqlany.Commit()
            CommitCommand = True
        End If

CommitX:
        Exit Function
ErrHandler:

        EVT.MsgBoxDbg("Commit command failed." & VB.vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume CommitX
    End Function

    Private Function RollbackCommand() As Boolean
        If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
            Return DATABASE.Rollback()
        Else
            On Error GoTo ErrHandler
            sqlany.Rollback()
            RollbackCommand = True
        End If

RollbackX:
        Exit Function
ErrHandler:

        EVT.MsgBoxDbg("Rollback command failed." & VB.vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume RollbackX
    End Function

    'Stops the database engine of the EVT5-database.
    'If DbName is "" then all engines are stopped.
    Private Sub Stop_EVT5DB(ByVal DbName As String)
        ' FBSQL evt5 files need no engine stop. An empty name stops every engine with "dbstop -x".
        ' Otherwise the database window is polled four times at 100 ms intervals, and dbstop runs
        ' only if it is still open. Errors, such as a failed Shell, are swallowed.
        If USE_FBSQLEVT = True Then Return

        On Error GoTo ErrHandler
        If DbName = "" Then
            Shell("dbstop -x", AppWinStyle.MinimizedNoFocus)
            Exit Sub
        End If

        'We try up to 4 times (sleep=100msec) before calling dbstop.
        For i As Integer = 1 To 4
            EVT.pause(100)
            Dim lpClassName As String = Nothing
            ' With no class name the window is looked up by title alone, and a zero handle means
            ' it no longer exists.
            If CONSTS.FindWindow(lpClassName, DbName) = 0 Then
                'The database window is already closed.
                Exit Sub
            End If
        Next i

        Shell("dbstop -x " & DbName, AppWinStyle.MinimizedNoFocus)
StopEvt5DbX:
        Exit Sub

ErrHandler:
        Resume StopEvt5DbX
    End Sub

    'This is often done after EvtDisconnectQuadalin() because the ActiveDbConnection must be "Els4ExportCon"
    Private Function SetDbConnection(ByVal DbCon As String) As Boolean

        ' Selects evt5 with DATABASE.SetConnection, or with a "set connection" command sent
        ' through sqlany; every other name goes to DATABASE.SetConnection. ActiveDbConnection
        ' changes only on success, so after a failure it still names the previous connection.
        Dim f As Boolean

        If DbCon = EVT5X_CON Then
            If USE_FBSQLEVT Then
                f = DATABASE.SetConnection(DbCon) 'HLI2ODBC.SetConnection Event5
            ElseIf ConnectEVT5_ODBC Then
                f = DATABASE.SetConnection(DbCon) 'HLI2ODBC.SetConnection Event5
            Else
                Dim xsql As String = "set connection " & DbCon
                f = ExecuteSQLCmd(xsql)
            End If
        Else
            f = DATABASE.SetConnection(DbCon) 'HLI2ODBC.SetConnection Els4
        End If

        If f Then
            ActiveDbConnection = DbCon
            Return True
        End If

        Return False
    End Function
    '----------------------------------------------------------------


    Private Sub cmdConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfig.Click

        ' Opens the settings dialog; ignored while an export runs. For non-MSSQL backends a valid
        ' evt5 file path is required first. Changes to max events (I5), months (S2), automatic
        ' time (S6) and the five group checkboxes are written to the config, after which the
        ' filter and cut-off are reloaded.
        Dim i As Integer
        Dim xdata, xinfo As String
        Dim dateChanged, otherChanged, noData As Boolean

        If MousePointer <> 0 Then Exit Sub
        '------
        If Not DATABASE.USE_MSSQL Then
            'Clears blanks before and after string
            xinfo = Trim(txtEvtDb.Text)
            If xinfo = "" Then
                EnableFileControls(True)
                Beep()
                EVT.xSetFocus(txtEvtDb)
                Exit Sub
            End If

            If Not EVT.FileExists(xinfo, True) Then
                EnableFileControls(True)
                EVT.xSetFocus(txtEvtDb)
                Exit Sub
            End If
        End If

        MousePointer = 11

        xdata = EVT.Read_VarConfig("S6", noData)
        'S6=Auto Import and Export Jobs
        If Not noData Then
            With evtconfigF
                If xdata = "" Then
                    .txtAutoTime.Text = ""
                    .chkAutoMode.CheckState = CheckState.Unchecked
                    .txtAutoTime.Visible = False
                Else
                    i = EVT.valI(xdata)
                    ' The stored automatic time is an integer such as 730, padded to "0730" and
                    ' shown as "07:30".
                    xdata = EVT.str0(i, 4) 'xdata has the pattern "0000" to "2359"
                    .txtAutoTime.Text = Mid(xdata, 1, 2) & ":" & Mid(xdata, 3, 2)
                    .chkAutoMode.CheckState = CheckState.Checked : .txtAutoTime.Visible = True
                End If
                .chkEventGroup(0).CheckState = EVT.CCheckState(Math.Abs(CInt(EventExportOk(EV319))))
                .chkEventGroup(1).CheckState = EVT.CCheckState(Math.Abs(CInt(EventExportOk(318))))
                .chkEventGroup(2).CheckState = EVT.CCheckState(Math.Abs(CInt(EventExportOk(317))))
                .chkEventGroup(3).CheckState = EVT.CCheckState(Math.Abs(CInt(EventExportOk(316))))
                .chkEventGroup(4).CheckState = EVT.CCheckState(Math.Abs(CInt(EventExportOk(315))))

                For i = 0 To 4
                    ' Each checkbox remembers its initial state in Tag so that changes can be
                    ' detected after the dialog closes.
                    .chkEventGroup(i).Tag = CStr(.chkEventGroup(i).CheckState)
                Next i
            End With

            'Bei Cancel keine Änderung im Hauptfenster! (default)
            If evtconfigF.ShowDialog() = Windows.Forms.DialogResult.OK Then
                With evtconfigF
                    i = VB6.GetItemData(.cbMaxEvents, .cbMaxEvents.SelectedIndex)
                    If i <> EVT.MaxEvtEvents Then
                        EVT.MaxEvtEvents = i
                        If Not EVT.Write_VarConfig("I5", CStr(EVT.MaxEvtEvents), True) Then GoTo CancGetCfg
                    End If

                    i = VB6.GetItemData(.cbMonths, .cbMonths.SelectedIndex)
                    If i <> EVT.MaxListMonths Then
                        EVT.MaxListMonths = i
                        If Not EVT.Write_VarConfig("S2", CStr(EVT.MaxListMonths), True) Then GoTo CancGetCfg
                        dateChanged = True
                    End If

                    If .chkAutoMode.CheckState = CheckState.Unchecked Then
                        ' If automatic mode was already off, nothing is written. Otherwise S6 is
                        ' cleared with "null" and "ED1" is sent so the scheduler picks up the
                        ' change.
                        If xdata = "" Then GoTo GoOnAutoModeOff
                        If Not EVT.Write_VarConfig("S6", "null", True) Then GoTo CancGetCfg
                        If Not EVT.Send_OnlineCmd("ED1", True) Then GoTo CancGetCfg
GoOnAutoModeOff:
                    Else
                        If xdata <> .txtAutoTime.Tag.ToString Then
                            xdata = CStr(EVT.valI16(.txtAutoTime.Tag.ToString))
                            If Not EVT.Write_VarConfig("S6", xdata, True) Then GoTo CancGetCfg
                            If Not EVT.Send_OnlineCmd("ED1", True) Then GoTo CancGetCfg
                        End If
                    End If

                    For i = 0 To 4
                        If .chkEventGroup(i).Tag.ToString <> CStr(.chkEventGroup(i).CheckState) Then
                            otherChanged = True
                            Exit For
                        End If
                    Next i
                    ' If no group changed, only a changed month count needs the cut-off
                    ' recomputed; a change to max events alone needs no refresh.
                    If Not otherChanged Then
                        If dateChanged Then GoTo GetEvtCfgX
                        GoTo CancGetCfg
                    End If

                    ' The whole filter is rebuilt from the five groups: each event number inherits
                    ' the flag of its xLogNr group, and numbers without a group 0 to 4 stay False.
                    System.Array.Clear(EventExportOk, 0, EventExportOk.Length)
                    EventExportOk(EV319) = (.chkEventGroup(0).CheckState = CheckState.Checked)
                    EventExportOk(318) = (.chkEventGroup(1).CheckState = CheckState.Checked)
                    EventExportOk(317) = (.chkEventGroup(2).CheckState = CheckState.Checked)
                    EventExportOk(316) = (.chkEventGroup(3).CheckState = CheckState.Checked)
                    EventExportOk(315) = (.chkEventGroup(4).CheckState = CheckState.Checked)
                End With

                For i = 0 To MAX_EREIGNISNR
                    Select Case EVT.xLogNr(i)
                        Case 0 : EventExportOk(i) = EventExportOk(EV319)
                        Case 1 : EventExportOk(i) = EventExportOk(318)
                        Case 2 : EventExportOk(i) = EventExportOk(317)
                        Case 3 : EventExportOk(i) = EventExportOk(316)
                        Case 4 : EventExportOk(i) = EventExportOk(315)
                    End Select
                Next i

                ' Reading the stored data back keeps erLogOk and EvtFilterString consistent with
                ' what was actually saved.
                If Write_EventFilterData() Then Get_EventFilterData()

GetEvtCfgX:
                Get_MaxDeleteDate()
            End If
CancGetCfg:
            ' Reached on OK and Cancel alike, so the dialog instance is disposed on every path
            ' that prepared it.
            evtconfigF.Dispose()    'Can release the variable
        End If

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Shows the wait cursor only while the dialog is open, then puts a non-empty result into the
    ''' path box and selects the text.
    ''' </summary>
    Private Sub cmdEvtDb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEvtDb.Click

        MousePointer = 11
        Dim xrc As String = EvtDbSearch()
        MousePointer = 0

        If xrc <> "" Then txtEvtDb.Text = xrc
        EVT.xSetFocus(txtEvtDb)
        EVT.SetSelText(txtEvtDb)
    End Sub

    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click

        MousePointer = 11
        Dim xrc As String = EvtDbNew()
        MousePointer = 0

        If xrc <> "" Then txtEvtDb.Text = xrc
        EVT.xSetFocus(txtEvtDb)
        EVT.SetSelText(txtEvtDb)
    End Sub

    ''' <summary>
    ''' Runs one export. Connect to evt5 and sync its config and descriptions, scan the source up to
    ''' the cut-off, ask for confirmation unless in automatic mode, then copy and delete in batches
    ''' and finally remove old Ereignis_Infos. Every failure sets ErrBreak or ends at FreeClosRtrn,
    ''' which disconnects evt5 and restores the UI.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim rec() As String
        Dim fieldlist, tablename, wherelist, ordinglst, sqlcmd As String
        Dim xDB, LfdNrList, authenticate_pwd, authenticate_uid, xsql, xx, xreason, xmsg As String
        Dim CurDate, xSysDt, PrevDate, HlpDest, xHlpDatum, xDBPath, xcnt As String
        Dim StmtId, lfdVal, ocnt, aa, pbVal, MaxStore, totalcnt, ExportCount, DuplicateCount As Integer
        Dim wcnt, FileNr, rc, rc2, SkipCount As Integer
        Dim i, pbCalc, NextSysDate, MinSysDate, MaxEvtDeleteDate, cnt, evtTotal, maxcolRec, LogIdx As Integer
        Dim ErrBreak, IgnoreRetDone, EndOfData, DB_Opened, MaxReached, DataTruncated, DataTruncated2 As Boolean
        Dim flag, MoreToDo, DateChanged As Boolean

        ' A nonzero cursor means an export is already running, so a second click is ignored.
        If MousePointer <> 0 Then Exit Sub

        '-------------------------------------------------------------------------
        Dim xfile As String = ""
        CurDate = ""
        PrevDate = ""
        xHlpDatum = ""

        '------
        If DATABASE.USE_MSSQL Then
            ' MSSQL always reaches evt5 through DATABASE, and the text box holds the derived
            ' connection string rather than a file path.
            ConnectEVT5_ODBC = True
        Else
            xx = Trim(txtEvtDb.Text)
            If xx = "" Then
                EnableFileControls(True)
                Beep()
                EVT.xSetFocus(txtEvtDb)
                Exit Sub
            End If

            If EVT.FileExists(xx, True) = False Then
                EnableFileControls(True)
                EVT.xSetFocus(txtEvtDb)
                Exit Sub
            End If

            txtEvtDb.Text = xx
            ' An enabled path box means the user may have typed a new path, so its directory is
            ' saved under C5 before connecting.
            If txtEvtDb.Enabled Then
                EvtDbPath = EVT.Extract_Pathname(xx) 'Set new quadalin-database path
                EVT.AddBS(EvtDbPath)
                MousePointer = 11
                If Not EVT.Write_VarConfig("C5", EVT.AddHk(EvtDbPath), True) Then
                    MousePointer = 0
                    Exit Sub
                End If
            End If
        End If

        ' Cursor 13 marks the form as busy. From here on cmdEsc and closing the form only set
        ' CancelRequest.
        MousePointer = 13
        EVT.LogStartInfoDone = True
        EVT.WriteLogFile(EVT.StringS("-", 76), False)
        xreason = lblInfo.Text
        EVT.WriteLogFileX(xreason)
        lblInfo.Text = ""
        lblStatus.Text = ""
        lblCount.Text = ""
        lblStatus.Visible = True
        pb.Value = 0
        CancelRequest = False
        EnableFileControls(False)
        cmdConfig.Enabled = False
        cmdOk.Enabled = False
        cmdEsc.Text = EVT.lg(15)  'OK->Escape
        EVT.pause(MAX_PBAR)       'n80308W
        '----------------------------------
        xDB = txtEvtDb.Text
        xreason = USINGX.using2S(EVT.lg(16), EVT5X_DBN, xDB)
        EVT.WriteLogFile(xreason, True)
        lblInfo.Refresh()
        xreason = USINGX.using1S(EVT.lg(17), EVT5X_DBN)
        lblInfo.Text = xreason
        EVT.WriteLogFile(xreason, True)
        EVT.pause(MAX_PBAR)       'n80308W
        '----------------------------------

        authenticate_uid = ""
        authenticate_pwd = ""
        ' Fills the login name and password used by the sqlany connect below.
        DATABASE.Get_QuadalinLogin(authenticate_uid, authenticate_pwd, USE_FBSQLEVT)

        If USE_FBSQLEVT Then
            flag = DATABASE.EvtConnectAsQuadalin(xDB, EVT5X_DBN, EVT5X_CON)
        Else
            ' On ODBC with SQLANY1X of at least 10, the DATABASE connection is used unless
            ' IsVersion5DB reports the file. In that case the sqlany object connects with the
            ' quoted "evt5db:<path>" string.
            If (Not DATABASE.USE_MSSQL) AndAlso DATABASE.USE_ODBC AndAlso (EVT.SQLANY1X >= 10) Then
                ConnectEVT5_ODBC = Not DATABASE.IsVersion5DB(xDB)
            End If

            If ConnectEVT5_ODBC Then
                flag = DATABASE.EvtConnectAsQuadalin(xDB, EVT5X_DBN, EVT5X_CON)
            Else
                xDBPath = EVT.AddChr34(EVT5X_DBN & ":" & xDB)
                flag = ConnectDatabase(xDBPath, EVT5X_CON, authenticate_uid, authenticate_pwd, 0, IgnoreRetDone)
            End If
        End If

        ' After a failed connect the main connection is reselected and, for file-based backends,
        ' the path controls are enabled again so the user can correct the path.
        If Not flag Then 'connect failed
            SetDbConnection("Els4ExportCon")
            If Not DATABASE.USE_MSSQL Then
                EnableFileControls(True)
                EVT.xSetFocus(txtEvtDb)
            End If
            GoTo FreeClosRtrn
        End If

        ' DB_Opened makes FreeClosRtrn disconnect evt5 and stop its engine on every later exit.
        DB_Opened = True
        ActiveDbConnection = EVT5X_CON

        'Select ODBC "evt5db" data
        If Not EvtHandleEvtConfig() Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If
        If Not EvtGetMinMaxLfdnr() Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If
        If Not EvtGetMinMaxSysDate() Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If
        If Not EvtGetEventDesc() Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If

        'Select ELS
        If Not SetDbConnection("Els4ExportCon") Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If

        ' Clears any row limit left from a previous run so the scan sees every row; FBSQL has no
        ' rowcount setting.
        If Not DATABASE.USE_FBSQL Then
            xsql = "set rowcount 0"
            If Not DATABASE.SQL_ExecSqlStatement(xsql, 0, IgnoreRetDone, False) Then
                ErrBreak = True
                GoTo FreeClosRtrn
            End If
        End If

        'To define which entries will be exported
        MinSysDate = EVT.DateDbToInt32(Mid(MaxDeleteDate, 1, 10))
        MaxEvtDeleteDate = EVT.TimeToInt32(Mid(MaxDeleteDate, 12, 8))

        xx = EVT.DateDbToGr(Mid(MaxDeleteDate, 1, 10))
        xreason = USINGX.using1S(EVT.lg(18), xx)
        lblInfo.Text = xreason
        EVT.WriteLogFile(xreason, True)
        lblInfo.Refresh()

        'Get all event ids up to the end of the configured time period
        tablename = "quadalin.Ereignisse"
        If DATABASE.USE_FBSQL Then
            tablename = DATABASE.Remove_QuadaLin(tablename)
        End If

        fieldlist = "SystemDatum,LfdNr,EreignisLogNr"
        wherelist = ""
        ordinglst = "order by LfdNr"

        ' First pass: a cursor over only SystemDatum, LfdNr and EreignisLogNr, ordered by LfdNr.
        ' It counts the rows inside the period and, on ODBC, records their LfdNr values.
        sqlcmd = "prepare S2 from select " & fieldlist
        sqlcmd = sqlcmd & " from " & tablename
        sqlcmd = sqlcmd & " " & ordinglst
        If Not DATABASE.SendWsqlExec(sqlcmd, StmtId, 2, IgnoreRetDone, "") Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If

        If Not DATABASE.SendWsqlExec("DECLARE C2 CURSOR FOR S2", StmtId, 0, IgnoreRetDone, "") Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If

        If Not DATABASE.SendWsqlExec("OPEN C2", StmtId, 0, IgnoreRetDone, sqlcmd) Then
            ErrBreak = True
            GoTo FreeClosRtrn
        End If

        '----- USE_ODBC PART ------
        If DATABASE.USE_ODBC Then
            On Error GoTo ErrSetLfdnr
            FileNr = FreeFile()
            xfile = EVT.AppDir & EVT_LFDNR_DAT
            ' Record length 4 matches one Integer, so each FilePut appends the next record and
            ' FileGet later reads them back in the same order.
            FileOpen(FileNr, xfile, OpenMode.Random, OpenAccess.Write, OpenShare.LockReadWrite, 4)
        End If
        '--------------------------

        i = 0
        maxcolRec = 3                         'SystemDatum, LfdNr, EreignisLogNr
        ReDim rec(maxcolRec)

        ' i counts rows inside the period. It is decremented again when a fetch fails or a row
        ' lies past the cut-off, so it ends as the exact number of rows to handle.
        Do
            If CancelRequest Then Exit Do

            i = i + 1
            ' Refreshes the counter and processes pending messages every 500 rows, which lets a
            ' cancel click be seen during long scans.
            If i Mod 500 = 0 Then                    'every 500 events
                lblStatus.Text = CStr(i)
                lblStatus.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If

            If Not DATABASE.FetchSqlDb(256, maxcolRec, rec, 2, StmtId, 100, IgnoreRetDone) Then
                i = i - 1
                ' A fetch that stopped on the tolerated code ends the scan normally; any other
                ' failure sets ErrBreak.
                ErrBreak = Not IgnoreRetDone
                Exit Do
            End If

            'All entries up to the end of the time period are exported.
            'The entries are sorted by LfdNr.
            NextSysDate = EVT.DateDbToInt32(Mid(rec(1), 1, 10))
            ' Because rows come in LfdNr order, the scan stops at the first row whose SystemDatum
            ' lies after the cut-off, even if later LfdNr values are older.
            If NextSysDate = MinSysDate Then
                If EVT.TimeToInt32(Mid(rec(1), 12, 8)) <= MaxEvtDeleteDate Then
                    GoTo ExportEvtX
                Else
                    i = i - 1
                    Exit Do
                End If
            ElseIf NextSysDate > MinSysDate Then
                i = i - 1
                Exit Do
            End If
ExportEvtX:

            ' EreignisLogNr selects the group, e.g. log number 2 tests erLogOk(3), which is group
            ' flag 317. wcnt counts only rows of selected groups.
            LogIdx = EVT.valI(rec(3)) + 1
            If erLogOk(LogIdx) Then
                wcnt = wcnt + 1

                'Maximum number of events!
                If Not DATABASE.USE_MSSQL Then
                    ' When the selected rows would push evt5 past MaxEvtEvents, an earlier row
                    ' date becomes the new cut-off with time 235959, so the export stops after
                    ' that whole day. MaxReached only adds a note to the messages.
                    If EvtEreigCnt + wcnt > EVT.MaxEvtEvents Then
                        If NextSysDate < MinSysDate Then
                            MinSysDate = NextSysDate : MaxEvtDeleteDate = 235959
                        End If
                        MaxReached = True
                    End If
                End If
            End If

            ' Every row inside the period is recorded, selected or not, because every one of them
            ' is deleted from the source later.
            If DATABASE.USE_ODBC Then
                lfdVal = EVT.valI(rec(2))
                FilePut(FileNr, lfdVal)
            End If

            ' The date of the first row in the period, shown as the start of the range and used as
            ' the archive date when evt5 was empty.
            If i = 1 Then MaxStore = NextSysDate
        Loop

        If DATABASE.USE_ODBC Then
            'end mark
            lfdVal = 0
            FilePut(FileNr, lfdVal)
            FileClose(FileNr)

            'n80371W: reopen for reading
            FileNr = 0
            FileNr = FreeFile()
            FileOpen(FileNr, xfile, OpenMode.Random, OpenAccess.Read, OpenShare.LockReadWrite, 4)    'n70420W
        End If

        ' Both statement results are checked; a nonzero code from closing the cursor or dropping
        ' the statement aborts the export.
        flag = DATABASE.SendWsqlExec("CLOSE C2", rc, 0, DataTruncated, "")
        flag = DATABASE.SendWsqlExec("DROP STATEMENT S2", rc2, 0, DataTruncated2, "")
        If ErrBreak OrElse rc <> 0 OrElse rc2 <> 0 Then GoTo FreeClosRtrn

        If CancelRequest Then
            lblInfo.Text = EVT.lg(19) 'Interrupted!
            EVT.pause(500)
        ElseIf i = 0 Then
            xmsg = USINGX.using1S(EVT.lg(20), EVT.DateInt32ToGr(MinSysDate))
            EVT.MsgBox1(xmsg, MsgBoxStyle.Information, "")
        Else
            lblStatus.Text = ""
            lblCount.Text = CStr(i)

            xx = EVT.DateInt32ToGr(MaxStore) & " - " & EVT.DateInt32ToGr(MinSysDate)
            ' Shows "selected/total" when some rows belong to unselected groups, e.g. 120 of 150
            ' gives "120/150".
            If wcnt = i Then
                xcnt = CStr(i)
            Else
                xcnt = CStr(wcnt) & "/" & CStr(i)
            End If
            ' Interactive runs must confirm the range and count; automatic mode goes straight on.
            If Not EVT.DO_AUTOMODE Then
                xmsg = USINGX.using1S(EVT.lg(21), xx) & VB.vbCrLf
                xmsg = xmsg & USINGX.using1S(EVT.lg(22), xcnt)
                If MaxReached Then xmsg = xmsg & VB.vbCrLf & VB.vbCrLf & "(" & EVT.lg(87) & ")"
                If EVT.MsgBox1(xmsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then GoTo FreeClosRtrn
            End If

            '------ START EXPORT ------
            xreason = USINGX.using2S(EVT.lg(23), xcnt, xx)
            If MaxReached Then xreason = xreason & VB.vbCrLf & "(" & EVT.lg(87) & ")"
            lblInfo.Text = xreason
            EVT.WriteLogFile(xreason, True)

            EVT.pause(MAX_PBAR)       'n80308W
            ' Limits each batch select to EVENTS_BY_LOOP rows on non-FBSQL backends; the FBSQL
            ' select uses "first 50" instead.
            If Not DATABASE.USE_FBSQL Then
                xsql = "set rowcount " & CStr(EVENTS_BY_LOOP)
                If Not DATABASE.SQL_ExecSqlStatement(xsql, 0, IgnoreRetDone, False) Then
                    ErrBreak = True
                    GoTo FreeClosRtrn
                End If
            End If

            ' Each pass re-prepares S2 over the view. Without ODBC there is no where clause, so
            ' each pass gets the lowest 50 LfdNr values, which works because the previous batch
            ' has already been deleted from the source.
            Do
                'Select the next EVENTS_BY_LOOP events
                tablename = "quadalin.VEreignisse"
                If DATABASE.USE_FBSQL Then
                    tablename = DATABASE.Remove_QuadaLin(tablename)
                End If

                fieldlist = "*"
                ordinglst = "order by LfdNr"
                If DATABASE.USE_FBSQL Then
                    sqlcmd = USINGX.using2S("prepare S2 from select first # #", CStr(EVENTS_BY_LOOP), fieldlist)
                Else
                    sqlcmd = "prepare S2 from select " & fieldlist
                End If

                sqlcmd = sqlcmd & " from " & tablename
                If DATABASE.USE_ODBC Then
                    ' Reads up to 50 saved values into an "in (...)" list, e.g. 120 values then 0
                    ' give lists of 50, 50 and 21 entries, the last one ending with the 0 marker.
                    For cnt = 1 To EVENTS_BY_LOOP
                        FileGet(FileNr, lfdVal)
                        If cnt = 1 Then
                            wherelist = "where LfdNr in (" & CStr(lfdVal)
                        Else
                            wherelist = wherelist & "," & CStr(lfdVal)
                        End If
                        If lfdVal = 0 Then
                            Exit For
                        End If
                    Next

                    wherelist = wherelist & ")"
                    sqlcmd = sqlcmd & " " & wherelist
                End If

                sqlcmd = sqlcmd & " " & ordinglst
                If Not DATABASE.SendWsqlExec(sqlcmd, StmtId, 2, IgnoreRetDone, "") Then
                    ErrBreak = True
                    GoTo FreeClosRtrn
                End If

                If Not DATABASE.SendWsqlExec("DECLARE C2 CURSOR FOR S2", StmtId, 0, IgnoreRetDone, "") Then
                    ErrBreak = True
                    GoTo FreeClosRtrn
                End If

                If Not DATABASE.SendWsqlExec("OPEN C2", StmtId, 0, IgnoreRetDone, sqlcmd) Then
                    ErrBreak = True
                    GoTo FreeClosRtrn
                End If

                ocnt = 0
                MoreToDo = False
                LfdNrList = ""
                maxcolRec = 18
                ReDim rec(maxcolRec)
                ' Handles up to 50 rows. When a 51st iteration is reached the batch is full, so
                ' MoreToDo is set and control jumps to the batch finish.
                Do
                    System.Windows.Forms.Application.DoEvents()
                    ocnt = ocnt + 1
                    If ocnt > EVENTS_BY_LOOP Then
                        MoreToDo = True
                        ocnt = ocnt - 1
                        GoTo LoopRoundX
                    End If

                    If Not DATABASE.FetchSqlDb(256, maxcolRec, rec, 2, StmtId, 100, IgnoreRetDone) Then
                        ocnt = ocnt - 1
                        ErrBreak = Not IgnoreRetDone
                        ' A fetch that stopped on the tolerated code means the source has no more
                        ' rows for this batch, which is treated as the end of the export range.
                        EndOfData = IgnoreRetDone
                        GoTo LoopRoundX
                    End If

                    'Specifies which events will be exported
                    NextSysDate = EVT.DateDbToInt32(Mid(rec(2), 1, 10))
                    ' Same cut-off check as in the scan, now on column 2; the first row past it
                    ' ends the whole export.
                    If NextSysDate = MinSysDate Then
                        If EVT.TimeToInt32(Mid(rec(2), 12, 8)) <= MaxEvtDeleteDate Then
                            GoTo StoreEvtX
                        Else
                            ocnt = ocnt - 1
                            EndOfData = True
                            GoTo LoopRoundX
                        End If
                    ElseIf NextSysDate > MinSysDate Then
                        ocnt = ocnt - 1
                        EndOfData = True
                        GoTo LoopRoundX
                    End If

StoreEvtX:
                    ' Every row inside the period joins LfdNrList and is deleted from the source
                    ' later. Only rows of selected groups are copied to evt5.
                    LfdNr = rec(1)
                    If ocnt = 1 Then
                        LfdNrList = LfdNr
                    Else
                        LfdNrList = LfdNrList & "," & LfdNr
                    End If
                    SystemDatum = rec(2)
                    ' View column order: 1 LfdNr, 2 SystemDatum, 3 EreignisDatum, 4 EreignisNr, 5
                    ' EreignisLogNr, 6 to 10 device fields, 11 to 16 person, card and info fields,
                    ' 17 ZE_Buchung, 18 MandantNr.
                    LogIdx = EVT.valI(rec(5)) + 1
                    If erLogOk(LogIdx) Then
                        EreignisDatum = rec(3)
                        EreignisNr = rec(4)
                        EreignisLogNr = rec(5)

                        DeviceNr = CStr(EVT.valI(rec(6)))
                        DeviceTyp = rec(7)
                        DeviceSerienNr = rec(8)
                        LeserNr = rec(9)
                        DeviceDesc = rec(10)

                        StammNr = CStr(EVT.valI(rec(11)))
                        TransponderTyp = rec(12)
                        TransponderSNr = rec(13)
                        KartenNr = rec(14)
                        EreignisInfoNr = rec(15)
                        EreignisInfo = rec(16)

                        ZE_Buchung = rec(17)
                        MandantNr = rec(18)

                        If DeviceTyp = "42" Then
                            'The real device type is stored in "Device_OtherData.DeviceTyp".
                            'Events of devices without this entry are not exported.
                            Dim intNr As Integer = EVT.valI(DeviceNr)
                            Dim xOtherDataElement As String = ""
                            If Not Get_DeviceOtherData(intNr, 300, "DeviceTyp", xOtherDataElement, "") Then
                                ErrBreak = True
                                GoTo LoopRoundX
                            End If

                            ' Such an event is counted in SkipCount and not copied. Its LfdNr is
                            ' already in LfdNrList, so it is still deleted from the source.
                            If xOtherDataElement = "" Then
                                SkipCount = SkipCount + 1
                                Continue Do
                            End If

                            DeviceTyp = xOtherDataElement

                        End If

                        ' The four handlers run on evt5 in a fixed order: the info step can
                        ' renumber EreignisInfoNr, which the link and event steps then use. The
                        ' main connection is reselected after each row.
                        If Not SetDbConnection(EVT5X_CON) Then
                            ErrBreak = True
                            GoTo LoopRoundX
                        End If

                        If Not EvtHandleDevices() Then
                            ErrBreak = True
                            GoTo LoopRoundX
                        End If
                        If Not EvtHandleEreignisInfos() Then
                            ErrBreak = True
                            GoTo LoopRoundX
                        End If
                        If Not EvtHandleEreignisInfoDevices() Then
                            ErrBreak = True
                            GoTo LoopRoundX
                        End If
                        If Not EvtHandleEreignisse(ExportCount, DuplicateCount) Then
                            ErrBreak = True
                            GoTo LoopRoundX
                        End If

                        ' This is the only exit from the inner loop that bypasses LoopRoundX, so
                        ' the code after the loop treats it as an error.
                        If Not SetDbConnection("Els4ExportCon") Then Exit Do
                    End If
                Loop

                rec = Nothing
                ErrBreak = True
                GoTo FreeClosRtrn

LoopRoundX:
                rec = Nothing
                aa = aa + ocnt
                ' aa is the running total of handled rows. With i = 400 and aa = 100, the bar gets
                ' 100 * 200 \ 400 = 50 of 200, and the title shows 50 \ 2 = 25 %.
                pbCalc = (aa * MAX_PBAR) \ i
                If pbCalc <> pbVal Then
                    pbVal = pbCalc
                    If pbVal <= MAX_PBAR Then pb.Value = pbVal
                End If
                pbCalc = pbCalc \ 2
                Me.Text = USINGX.using2S("[#%] #", CStr(pbCalc), Me.Tag.ToString)

                ' Uses the SystemDatum of the last handled row. DateChanged becomes True when this
                ' batch moved into a new day, and PrevDate keeps the day before.
                xSysDt = Mid(SystemDatum, 1, 10)
                If CurDate = "" Then
                    CurDate = xSysDt
                End If
                DateChanged = xSysDt <> CurDate
                If DateChanged Then
                    PrevDate = CurDate
                    CurDate = xSysDt
                End If

                xreason = CStr(aa) & Space(16) & EVT.DateDbToGr(xSysDt)         'n80460W
                lblStatus.Text = xreason
                lblStatus.Refresh()

                ' A cancel stops the batch loop after this batch has been finished and committed.
                If CancelRequest Then
                    lblInfo.Text = EVT.lg(19)                                   'Interrupted!
                    EVT.pause(500)
                    MoreToDo = False
                End If

                If ActiveDbConnection = EVT5X_CON Then
                    If Not SetDbConnection("Els4ExportCon") Then
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If
                End If

                flag = DATABASE.SendWsqlExec("CLOSE C2", rc, 0, DataTruncated, "")
                flag = DATABASE.SendWsqlExec("DROP STATEMENT S2", rc2, 0, DataTruncated2, "")
                If ErrBreak OrElse rc <> 0 OrElse rc2 <> 0 Then GoTo FreeClosRtrn

                ' An empty list at the end of the data still records the cut-off for the info
                ' cleanup; an empty list for any other reason ends the export.
                If LfdNrList = "" Then
                    If Not EndOfData Then GoTo FreeClosRtrn
                    xHlpDatum = EVT.DateInt32ToDb(MinSysDate) & " " & EVT.TimeInt32ToDb(MaxEvtDeleteDate)
                Else
                    ' evt5 is committed before the source rows are deleted. If the source delete
                    ' or commit then fails, the events exist in both databases, and a later run
                    ' detects them as duplicates through the -193 path.
                    If Not SetDbConnection(EVT5X_CON) Then
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If

                    If Not CommitCommand() Then
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If

                    If Not SetDbConnection("Els4ExportCon") Then
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If

                    ' Locks the source event tables before the batch delete. Delete and commit
                    ' failures are rolled back.
                    If Not DATABASE.Lock_EventTables() Then
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If

                    xsql = USINGX.using2S("delete from # where LfdNr in (#)", "quadalin.Ereignisse", LfdNrList)
                    If Not DATABASE.SQL_ExecDeleteStatement("", "", "", xsql, 0, IgnoreRetDone, "", -1, False) Then
                        DATABASE.Rollback()
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If

                    ' xHlpDatum is the date before which old Ereignis_Infos are removed. At the
                    ' end of the data it is the cut-off, on cancel the start of the previous day
                    ' (or none), otherwise the start of the current day. It is recomputed only on
                    ' a day change or after the last batch.
                    If DateChanged Or Not MoreToDo Then
                        If EndOfData Then
                            xHlpDatum = EVT.DateInt32ToDb(MinSysDate) & " " & EVT.TimeInt32ToDb(MaxEvtDeleteDate)
                        ElseIf CancelRequest Then
                            If PrevDate = "" Then
                                xHlpDatum = ""
                            Else
                                xHlpDatum = PrevDate & " 00:00:00"
                            End If
                        Else
                            xHlpDatum = xSysDt & " 00:00:00"
                        End If
                    End If

                    If Not DATABASE.Commit() Then
                        DATABASE.Rollback()
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If
                End If

                '########## MAX EVENTS ########
                totalcnt = totalcnt + ocnt
                evtTotal = EvtEreigCnt + ExportCount
                ' The full check runs only at a day boundary or the end of the data, so a day is
                ' never split between two evt5 files. MSSQL has no limit.
                If Not (CancelRequest Or ErrBreak Or DATABASE.USE_MSSQL) AndAlso (DateChanged Or EndOfData) AndAlso evtTotal >= EVT.MaxEvtEvents Then
                    xreason = USINGX.using1I(EVT.lg(24), EVT.MaxEvtEvents)            'n80459W
                    lblInfo.Text = xreason
                    EVT.WriteLogFile(xreason, True)
                    EVT.pause(400)

                    xreason = USINGX.using1S(EVT.lg(25), EVT5X_DBN)
                    lblInfo.Text = xreason
                    EVT.WriteLogFile(xreason, True)
                    EVT.pause(400)

                    ' Selects evt5 before disconnecting it, then stops its engine. DB_Opened is
                    ' cleared so FreeClosRtrn does not disconnect a second time.
                    If ActiveDbConnection = "Els4ExportCon" Then
                        flag = SetDbConnection(EVT5X_CON)
                    End If

                    flag = DisconnectDatabase(EVT5X_CON)
                    Stop_EVT5DB(EVT5X_DBN)
                    DB_Opened = False

                    If Not flag Then Exit Do

                    'The full database is renamed and replaced by an empty one.
                    If EvtMinSysDate = 0 Then
                        EvtMinSysDate = MaxStore
                    End If

                    ' Archive name: the evt5 directory plus the integer start date, a dash and
                    ' EVT5_DB. A failed rename or template copy ends the batch loop.
                    HlpDest = EvtDbPath & CStr(EvtMinSysDate) & "-" & EVT.EVT5_DB

                    xreason = USINGX.using2S(EVT.lg(26), EVT.AddChr34(xDB), EVT.AddChr34(HlpDest))
                    lblInfo.Text = xreason
                    EVT.WriteLogFile(xreason, True)
                    EVT.pause(800)
                    If Not EVT.RenameFile(xDB, HlpDest) Then Exit Do

                    xreason = USINGX.using1S(EVT.lg(27), EVT.AddChr34(xDB))
                    lblInfo.Text = xreason
                    EVT.WriteLogFile(xreason, True)
                    EVT.pause(800)
                    HlpDest = EVT.AppDir & EVT.EVT5_DB0
                    If Not EVT.CopyFile(HlpDest, xDB) Then Exit Do

                    ' Stops further batches after the rotation; the remaining events wait for the
                    ' next run.
                    MoreToDo = False
                End If

                If Not MoreToDo Then Exit Do
                MoreToDo = False
            Loop

            ' Cleanup needs the main connection. It runs only when xHlpDatum holds a full
            ' 19-character "yyyy-mm-dd hh:mm:ss" value.
            If ActiveDbConnection = EVT5X_CON AndAlso Not SetDbConnection("Els4ExportCon") Then
                ErrBreak = True
            ElseIf Len(xHlpDatum) = 19 Then
                xreason = EVT.lg(28) & " ..."
                lblInfo.Text = xreason
                EVT.WriteLogFile(xreason, True)
                EVT.pause(400)

                If Not DATABASE.USE_FBSQL Then
                    xsql = "set rowcount 0"
                    If Not DATABASE.SQL_ExecSqlStatement(xsql, 0, IgnoreRetDone, False) Then
                        ErrBreak = True
                        GoTo FreeClosRtrn
                    End If
                End If

                If Not DATABASE.Lock_EventTables() Then
                    ErrBreak = True
                Else
                    tablename = "quadalin.Ereignis_Infos"
                    fieldlist = "count(EreignisInfoNr)"
                    wherelist = USINGX.using1S("where EreignisDatum < #", DATABASE.Convert_DateTime(xHlpDatum))
                    wherelist = wherelist & " and not (EreignisInfoNr = 0)"
                    ' ErrBreak is passed as the failure flag, so a failed count is reported as an
                    ' error. Info number 0 is never deleted.
                    cnt = EVT.Get_Result(tablename, fieldlist, wherelist, ErrBreak)
                    If cnt <> 0 AndAlso Not DeleteEreignisInfos(tablename, wherelist, cnt) Then
                        ErrBreak = True
                    End If

                    xSysDt = Mid(xHlpDatum, 1, 10)
                    xx = USINGX.using1S(EVT.lg(29), EVT.DateDbToGr(xSysDt))              'Delete before #

                    ' Records the deletion in the journal and stores the date under D1, then sends
                    ' "ED" when D1 was written. All steps are committed together, and a failed
                    ' commit is rolled back.
                    If Not DATABASE.Write_Journal(JR_D, EVT.lg(30), xx, EVT.bediener, 0, False) Then
                        ErrBreak = True
                    End If
                    If EVT.Write_VarConfig("D1", EVT.AddHk(xSysDt), False) Then
                        EVT.Send_OnlineCmd("ED", False)
                    Else
                        ErrBreak = True
                    End If
                    If Not DATABASE.Commit() Then
                        DATABASE.Rollback()
                        ErrBreak = True
                    End If
                End If
            End If
        End If

' Common exit for success, cancel and every error path.
FreeClosRtrn:
        If DATABASE.USE_ODBC Then
            On Error GoTo 0
        End If

        If DB_Opened Then
            xreason = USINGX.using1S(EVT.lg(25), EVT5X_DBN)
            lblInfo.Text = xreason
            EVT.WriteLogFile(xreason, True)
            EVT.pause(400)
            ' DisconnectDatabase acts on the evt5 connection, so it is selected first when the
            ' main one is active.
            If ActiveDbConnection = "Els4ExportCon" Then
                flag = SetDbConnection(EVT5X_CON)
            End If
            flag = DisconnectDatabase(EVT5X_CON)
            Stop_EVT5DB(EVT5X_DBN)
        End If

        ' If evt5 is still marked active, the main connection is reselected and any open work on
        ' it is rolled back.
        If ActiveDbConnection = EVT5X_CON Then
            If SetDbConnection("Els4ExportCon") Then
                DATABASE.Rollback()
            End If
        End If

        ' An error or cancel during automatic mode switches the mode off and restores the window,
        ' which keeps Timer1_Tick from closing the form.
        If EVT.DO_AUTOMODE And (CancelRequest Or ErrBreak) Then
            EVT.DO_AUTOMODE = False
            Me.WindowState = FormWindowState.Normal
        End If

        xx = VB6.Format(Now, "dd.MM.yyyy HH:mm")
        xreason = USINGX.using1S(EVT.lg(31), xx)

        If ErrBreak Then
            xx = EVT.lg(32)   'Error occured!
            EVT.WriteLogFile(xx, True)
            xreason = xreason & VB.vbCrLf & xx
        End If

        If CancelRequest Then
            xx = EVT.lg(19) 'Interrupted!
            EVT.WriteLogFile(xx, True)
            xreason = xreason & VB.vbCrLf & xx
        End If

        ' totalcnt counts every handled row, including unselected, skipped and duplicate ones. A
        ' difference from ExportCount uses the two-number message, e.g. 120 of 150.
        If ExportCount = totalcnt Then
            xx = USINGX.using1I(EVT.lg(33), ExportCount)
            EVT.WriteLogFile(xx, True)
            xreason = xreason & VB.vbCrLf & xx
        Else
            xx = USINGX.using2I(EVT.lg(34), ExportCount, totalcnt)
            EVT.WriteLogFile(xx, True)
            xreason = xreason & VB.vbCrLf & xx
        End If
        lblInfo.Text = xreason

        If DuplicateCount <> 0 Then
            xx = USINGX.using1I("INFO: DuplicateCount: #", DuplicateCount)      'n70359W
            EVT.WriteLogFile(xx, True)
        End If

        cmdEsc.Text = EVT.lg(35)
        cmdOk.Enabled = True
        cmdConfig.Enabled = True
        ' After a complete run the percentage title and the full bar stay visible; otherwise both
        ' are reset.
        If Not EndOfData Then
            Me.Text = Me.Tag.ToString    'Set title as default
            pb.Value = 0                 'Set bar as empty
        End If

        ' FileNr is still 0 when the LfdNr file was never opened, so nothing is closed then.
        If DATABASE.USE_ODBC AndAlso FileNr <> 0 Then
            FileClose(FileNr)
        End If
        If SkipCount > 0 Then
            SkipCount = 0
        End If

        MousePointer = 0
        Exit Sub

' Reached from errors in the LfdNr file section. After the message, cleanup continues at
' FreeClosRtrn.
ErrSetLfdnr:
        EVT.Display_ErrMsg(Err, Me.Name, "cmdOk_Click", "", False)
        Resume FreeClosRtrn

    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' While busy, a click only requests cancellation. The cursor switches to wait but stays
        ' nonzero, so the form remains busy until the loops react.
        If MousePointer <> 0 Then
            CancelRequest = True
            MousePointer = 11
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the form and reads all settings in order: customer name, I8 version, event
    ''' descriptions, and a check that the user is a DBA. It then sets the evt5 file names, the path
    ''' and backend, the filter, the cut-off and MaxEvtEvents. Any failure falls through to
    ''' Me.Close; in automatic mode the timer starts the export.
    ''' </summary>
    Private Sub evtexportF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim failed As Boolean
        Dim prefix As String
        Dim xStr As String
        Dim fileExsts As Boolean

        If Not DATABASE.USE_MSSQL Then
            sqlany = New sqlany4
            sqlany.FetchBufferSize = 256
        End If

        EVT.CenterForm(Me)
        '------ Program title ----------------
        Frame1.Text = USINGX.using2I(" V#.# ", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        ' Bit masks from high to low, shared by Write_EventFilterData and Get_EventFilterData.
        xbit(0) = &H80S
        xbit(1) = &H40S
        xbit(2) = &H20S
        xbit(3) = &H10S
        xbit(4) = &H8S
        xbit(5) = &H4S
        xbit(6) = &H2S
        xbit(7) = &H1S

        EVT.KUNDEN_NAME = EVT.Get_Field("quadalin.ELS_Config", "Kunden_Name", "", failed)
        If Not failed Then
            prefix = ""
            If DATABASE.USE_MSSQL Then prefix = "MSSQL - "
            If DATABASE.USE_FBSQL Then prefix = "FBSQL - "
            Me.Tag = (EVT.AppTitle & " - " & prefix & EVT.KUNDEN_NAME)
            Me.Text = Me.Tag.ToString

            EVT.DB_I8Version = EVT.valI(EVT.Read_VarConfig("I8", failed))
            If Not failed Then
                If EVT.Read_EventDesc() Then
                    If EVT.Check_User(EVT.bediener) Then
                        EVT.UserIsDBA = DATABASE.Get_User_DBAauth(EVT.bediener, failed)
                        If Not failed Then
                            If Not EVT.UserIsDBA Then
                                EVT.MsgBox1(USINGX.using1S(EVT.lg(36), EVT.bediener), MsgBoxStyle.Critical, "")
                                GoTo XFrmX
                            End If

                            If DATABASE.USE_MSSQL Then
                                Dim wstr As String = EVT.lg(37)
                                wstr = wstr & " (ODBC-DSN) :"
                                lblEvtDb.Text = wstr
                            Else
                                lblEvtDb.Text = EVT.lg(37) & " :"
                            End If

                            txtEvtDb.Text = ""

                            cmdEvtDb.Text = "&" & EVT.lg(38)
                            If DATABASE.USE_FBSQL Then
                                EVT.EVT5_DB = "evt5.fdb"
                                EVT.EVT5_DB0 = "evt5!0.fdb"
                            Else
                                EVT.EVT5_DB = "evt5.db"
                                EVT.EVT5_DB0 = "evt5.db0"
                            End If
                            cmdNew.Text = "&" & EVT.lg(39)
                            cmdNew.Enabled = EVT.FileExists(EVT.AppDir & EVT.EVT5_DB0, False)
                            cmdConfig.Text = "&" & EVT.lg(40) & " ..."
                            cmdConfig.Enabled = Not EVT.DO_AUTOMODE

                            lblInfo.Text = ".........."
                            lblStatus.Text = ""
                            lblCount.Text = ""
                            pb.Value = 0   'n80459W
                            pb.Minimum = 0
                            pb.Maximum = MAX_PBAR
                            cmdOk.Text = EVT.lg(41)
                            cmdEsc.Text = EVT.lg(35)

                            If DATABASE.USE_MSSQL Then
                                EvtDbPath = ""
                                ' MSSQL derives the evt5 connection string by replacing the first
                                ' ":els5" in DB_START, ignoring case.
                                xStr = Replace(EVT.DB_START, ":els5", ":evt5", , 1, CompareMethod.Text)
                                txtEvtDb.Text = xStr
                                EnableFileControls(False)
                            Else
                                EvtDbPath = EVT.Read_VarConfig("C5", failed)
                                If failed Then GoTo XFrmX

                                ' With no stored directory, automatic mode is switched off, the
                                ' evt5 format follows the main backend, and the user must choose a
                                ' file.
                                If EvtDbPath = "" Then
                                    EVT.DO_AUTOMODE = False
                                    USE_FBSQLEVT = DATABASE.USE_FBSQL
                                Else
                                    EVT.AddBS(EvtDbPath)

                                    xStr = EvtDbPath & EVT.EVT5_DB
                                    fileExsts = EVT.FileExists(xStr, False)
                                    ' With FBSQL the new evt5.fdb is preferred. If only an old
                                    ' evt5.db exists, the file names switch back to the .db pair
                                    ' and the sqlany or ODBC path is used. If neither exists, the
                                    ' FBSQL format is kept.
                                    If DATABASE.USE_FBSQL Then
                                        If fileExsts Then
                                            USE_FBSQLEVT = True
                                        Else
                                            'fall back to an existing old-style evt5.db
                                            prefix = EvtDbPath & "evt5.db"
                                            fileExsts = EVT.FileExists(prefix, False)
                                            If fileExsts Then
                                                EVT.EVT5_DB = "evt5.db"
                                                EVT.EVT5_DB0 = "evt5.db0"
                                                xStr = prefix
                                            Else
                                                USE_FBSQLEVT = True
                                            End If
                                        End If
                                    End If
                                    txtEvtDb.Text = xStr
                                    ' The path controls are enabled only when the expected file is
                                    ' missing.
                                    EnableFileControls(Not fileExsts)
                                End If
                            End If

                            If Get_EventFilterData() Then
                                If Get_MaxDeleteDate() Then
                                    EVT.MaxEvtEvents = EVT.valI(EVT.Read_VarConfig("I5", failed))
                                    If Not failed Then
                                        ' An unset limit of 0 becomes 500000 events.
                                        If EVT.MaxEvtEvents = 0 Then EVT.MaxEvtEvents = 500000
                                        If EVT.DO_AUTOMODE Then
                                            Me.WindowState = FormWindowState.Minimized
                                            ' After the form has loaded, the timer starts the
                                            ' export once.
                                            Timer1.Interval = 800
                                            Timer1.Enabled = True
                                        End If
                                        Exit Sub
                                    End If
                                End If
                            End If
XFrmX:

                        End If
                    End If
                End If
            End If
        End If
        Me.Close()
    End Sub

    Private Sub evtexportF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim i As Integer

        ' Closing during an export is turned into a cancel request, and the form stays open.
        If MousePointer <> 0 Then
            CancelRequest = True
            MousePointer = 11
            eventArgs.Cancel = True
        Else
            DATABASE.DisconnectQuadalin()
            EVT.Stop_els5db()

            If DATABASE.USE_ODBC Then
                ' Closes all files opened with FileOpen and deletes the LfdNr file, ignoring a
                ' missing file.
                FileClose() 'Closes all open files
                Dim xFile As String = EVT.AppDir & EVT_LFDNR_DAT
                On Error Resume Next
                Kill(xFile)
                i = Err.Number
                On Error GoTo 0
            End If

            sqlany = Nothing
        End If
    End Sub

    Private Sub evtexportF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    ''' <summary>
    ''' Fires once, runs the whole export synchronously, and closes the form afterwards only if
    ''' automatic mode is still on, that is, when no error or cancel occurred.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        cmdOk_Click(cmdOk, New System.EventArgs())
        If EVT.DO_AUTOMODE Then
            EVT.pause(500)
            Me.Close()
        End If
    End Sub

End Class
