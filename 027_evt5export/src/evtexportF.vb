Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class evtexportF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Name of the scratch file, kept in the application directory, that on ODBC holds each counted
	''' LfdNr as a 4-byte record between the counting pass and the batch pass; FormClosing deletes
	''' it.
	''' </summary>
	Private Const EVT_LFDNR_DAT As String = "evtlfdnr.dat"
	Private Const RTDSK50 As String = "rtdsk50.exe"
	Private Const DBENG50 As String = "dbeng50.exe"
	Private Const JR_D As String = "D"
	''' <summary>
	''' Rows handled per batch: used as the "set rowcount" limit, as the Firebird "first #" limit,
	''' and as the length of each LfdNr list read back from the scratch file.
	''' </summary>
	Private Const EVENTS_BY_LOOP As Integer = 50
	''' <summary>
	''' Maximum of the progress bar, which spans 0 to 200; it is also passed to pause as a short
	''' delay.
	''' </summary>
	Private Const MAX_PBAR As Integer = 200
	''' <summary>
	''' Highest index of EventExportOk; entries 0 to 299 are per event number, and entries 315 to
	''' 319 are the five group switches shown in the config dialog.
	''' </summary>
	Private Const EV319 As Integer = 319
	Private sqlany As sqlany4
	
	''' <summary>
	''' Export flag per event number; Write_EventFilterData packs all 320 entries into 40 bytes and
	''' stores them as 80 hex characters under config key "C4".
	''' </summary>
	Private EventExportOk(EV319) As Boolean
	''' <summary>
	''' Bit masks 128 down to 1, filled in Load, so bit i of each packed byte belongs to entry idx +
	''' i (most significant bit first).
	''' </summary>
	Private xbit(7) As Byte
	''' <summary>
	''' Entries 1 to 5 mirror EventExportOk(319) down to (315). cmdOk_Click indexes this array with
	''' EreignisLogNr + 1, so log number 0 selects entry 1; entry 0 is never assigned and stays
	''' False.
	''' </summary>
	Private erLogOk(5) As Boolean
	
	''' <summary>
	''' Values of the event currently being exported, filled from each VEreignisse row in
	''' cmdOk_Click and read by the EvtHandle* functions; EvtHandleEreignisInfos may replace
	''' EreignisInfoNr before the later handlers use it.
	''' </summary>
	Private LfdNr As String
	Private SystemDatum As String
	Private EreignisDatum As String
	Private EreignisNr As String
	Private EreignisLogNr As String
	Private DeviceNr As String
	Private DeviceTyp As String
	Private DeviceSerienNr As String
	Private LeserNr As String
	Private DeviceDesc As String
	Private StammNr As String
	Private TransponderTyp As String
	Private TransponderSNr As String
	Private KartenNr As String
	Private EreignisInfoNr As String
	Private EreignisInfo As String
	Private ZE_Buchung As String
	Private MandantNr As String
	
	''' <summary>
	''' Name of the connection last made current through SetDbConnection (or assigned directly);
	''' checked before disconnecting, switching back or rolling back.
	''' </summary>
	Private ActiveDbConnection As String
	''' <summary>
	''' Directory of the target file with a trailing backslash; persisted under config key "C5" and
	''' used to name a replaced target file.
	''' </summary>
	Private EvtDbPath As String
	''' <summary>
	''' Cutoff in the form "yyyy-mm-dd hh:mm:ss" built by Get_MaxDeleteDate; source rows with a
	''' later SystemDatum are neither counted nor exported.
	''' </summary>
	Private MaxDeleteDate As String
	''' <summary>
	''' Five 0/1 digits for the group switches, for example "1,1,0,0,0", inserted into the info
	''' text.
	''' </summary>
	Private EvtFilterString As String
	
	''' <summary>
	''' Database name and connection name of the target; the same database name is used to stop its
	''' server after disconnecting.
	''' </summary>
	Private EVT5X_DBN As String = "evt5db"
	Private EVT5X_CON As String = "evt5Con"
	
	''' <summary>
	''' Smallest and largest LfdNr already in the target's Ereignisse, both 0 when no row was
	''' returned.
	''' </summary>
	Private EvtMinLfdnr As Integer
	Private EvtMaxLfdnr As Integer
	''' <summary>
	''' EreigCnt read from the target's EVT_Config; added to the events exported in this run and
	''' compared with MaxEvtEvents to decide when to switch to a fresh target file.
	''' </summary>
	Private EvtEreigCnt As Integer
	''' <summary>
	''' Dates of the rows at EvtMinLfdnr and EvtMaxLfdnr as DateDbToInt32 values; the minimum
	''' becomes part of the name of a replaced target file.
	''' </summary>
	Private EvtMinSysDate As Integer
	Private EvtMaxSysDate As Integer
	
	Private FrmMousePtr As Integer
	''' <summary>
	''' Set by cmdEsc_Click or FormClosing while a run is busy; cmdOk_Click checks it between
	''' fetches and between batches.
	''' </summary>
	Private CancelRequest As Boolean
	''' <summary>
	''' True only when none of the five group switches is set, which adds an extra line to the info
	''' text.
	''' </summary>
	Private EvtFilterAllActive As Boolean
	''' <summary>
	''' True when the target is a Firebird file handled entirely through DATABASE functions.
	''' </summary>
	Private USE_FBSQLEVT As Boolean
	''' <summary>
	''' True when the target is reached over ODBC through DATABASE functions; cmdOk_Click always
	''' sets it under MSSQL.
	''' </summary>
	Private ConnectEVT5_ODBC As Boolean
	
	''' <summary>
	''' Stores the value and applies the matching cursor to the form and its four labels: 0 gives
	''' the default cursor, 11 the wait cursor, and 13 the app-starting cursor. Any other value
	''' raises run-time error 5. Every button handler and FormClosing reads a non-zero value as "a
	''' run is in progress".
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			Return FrmMousePtr
		End Get
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
			Select Case FrmMousePtr
				Case 0
					Me.Cursor = System.Windows.Forms.Cursors.Default
					lblEvtDb.Cursor = System.Windows.Forms.Cursors.Default
					lblInfo.Cursor = System.Windows.Forms.Cursors.Default
					lblStatus.Cursor = System.Windows.Forms.Cursors.Default
					lblCount.Cursor = System.Windows.Forms.Cursors.Default

				Case 11
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
					lblEvtDb.Cursor = System.Windows.Forms.Cursors.WaitCursor
					lblInfo.Cursor = System.Windows.Forms.Cursors.WaitCursor
					lblStatus.Cursor = System.Windows.Forms.Cursors.WaitCursor
					lblCount.Cursor = System.Windows.Forms.Cursors.WaitCursor

				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
					lblEvtDb.Cursor = System.Windows.Forms.Cursors.AppStarting
					lblInfo.Cursor = System.Windows.Forms.Cursors.AppStarting
					lblStatus.Cursor = System.Windows.Forms.Cursors.AppStarting
					lblCount.Cursor = System.Windows.Forms.Cursors.AppStarting

				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Reads the EreignisInfoNr values matching xwhere from xtable and deletes those rows one at a
	''' time, returning False as soon as a read or delete fails. Rows already deleted stay deleted
	''' within the caller's transaction, which cmdOk_Click commits or rolls back afterwards.
	''' </summary>
	Private Function DeleteEreignisInfos(ByVal xtable As String, ByVal xwhere As String, ByVal maxrecL As Integer) As Boolean
		Dim icnt, ii, xcount, maxrec As Integer
		Dim rc, idone, MoreDataAvailable, DataTruncated As Boolean
		Dim sqlstr As String
		Dim xField As String
		Dim xRecord(,) As String
		
		' Caps one call at 32760 rows, so a count of 40000 deletes only the first 32760 rows found
		' and leaves the rest for a later run.
		If maxrecL > 32760 Then
			maxrec = 32760
		Else
			maxrec = maxrecL
		End If
		
		xField = "EreignisInfoNr"
		icnt = 1
		
		ReDim xRecord(maxrec, icnt)
		
		' Reads one column and up to maxrec rows; xwhere must already begin with "where", as the
		' caller builds it.
		If Not ReadXRowsXFields(xtable, xField, xwhere, "", icnt, maxrec, xRecord, 100, idone, xcount, DataTruncated) Then
			Erase xRecord
			Exit Function
		End If
		
		For ii = 1 To xcount
			' Each row is deleted by its own number, with -198 passed as the value the delete call
			' may tolerate.
			sqlstr = USINGX.using2S("delete from # where EreignisInfoNr=#", xtable, xRecord(ii, 1))
			If Not DATABASE.SQL_ExecDeleteStatement("", "", "", sqlstr, -198, idone, "", -1, False) Then
				Exit Function
			End If
			If idone Then icnt = icnt + 1
		Next ii
		
		Erase xRecord
		DeleteEreignisInfos = True
	End Function
	
	''' <summary>
	''' True narrows the path box to 3765 twips so the search and new buttons fit beside it, and
	''' shows them; False hides both buttons and widens the box to 4950 twips, leaving only a
	''' read-only path.
	''' </summary>
	Private Sub EnableFileControls(ByVal DoEnable As Boolean)
		
		If DoEnable Then
			txtEvtDb.Width = VB6.TwipsToPixelsX(3765)
			txtEvtDb.Enabled = True
			cmdNew.Visible = True
			cmdEvtDb.Visible = True
			Call EVTEXPORT1.SetSelText(txtEvtDb)
			' Choosing a file needs the user, so automatic mode is switched off; Timer1_Tick then
			' leaves the form open after its run.
			DO_AUTOMODE = False
		Else
			txtEvtDb.Enabled = False
			cmdNew.Visible = False
			cmdEvtDb.Visible = False
			txtEvtDb.Width = VB6.TwipsToPixelsX(4950)
		End If
	End Sub
	
	''' <summary>
	''' Packs the 320 flags of EventExportOk into hex and stores them under "C4". The loop runs for
	''' idx = 0, 8, ..., 312 and stops at 320, giving 40 bytes. For example, if only entries 0 and 2
	''' are set, the first byte is 128 Or 32 = 160.
	''' </summary>
	Private Function Write_EventFilterData() As Boolean
		Dim i, ii, ibyte, idx As Integer
		Dim rB, sVal As String
		Dim xret As Boolean
		
		sVal = ""
		
		idx = 0
		Do 
			ibyte = 0
			For i = 0 To 7
				ii = idx + i
				If EventExportOk(ii) Then
					ibyte = ibyte Or xbit(i)
				End If
			Next i
			sVal = sVal & EVTEXPORT1.hex0(ibyte, 2)
			idx = idx + 8
		Loop Until idx > EV319
		
		' The hex string is passed through AddHk before it is written, and Get_EventFilterData
		' reads the same key back.
		rB = EVTEXPORT1.AddHk(sVal)
		xret = EVTEXPORT1.Write_VarConfig("C4", rB, True)
		
		Write_EventFilterData = xret
	End Function
	
	''' <summary>
	''' Rebuilds EventExportOk from "C4", then derives erLogOk, EvtFilterAllActive and
	''' EvtFilterString from the five group entries. It returns False only when the config read
	''' reports truncation.
	''' </summary>
	Private Function Get_EventFilterData() As Boolean
		Dim xret As Boolean
		Dim rB, sVal As String
		Dim i, ii, ibyte, idx As Integer
		Dim MoreDataAvailable As Boolean
		
		rB = EVTEXPORT1.Read_VarConfig("C4", MoreDataAvailable)
		If MoreDataAvailable Then Exit Function
		
		' The array is cleared first, so entries not covered by the stored value, or by the
		' defaults, end up False.
		System.Array.Clear(EventExportOk, 0, EventExportOk.Length)
		' Anything other than exactly 80 hex characters (nothing stored yet, or a damaged value)
		' falls back to the defaults: events in groups 0, 1 and 2 and their three group switches
		' are enabled, and groups 3 and 4 are disabled.
		If Len(rB) <> 80 Then
			For i = 0 To 299
				Select Case EVTEXPORT1.xLogNr(i)
					Case 0, 1, 2
						EventExportOk(i) = True
				End Select
			Next i
			EventExportOk(EV319) = True
			EventExportOk(318) = True
			EventExportOk(317) = True
		Else
			' Each pair of characters is one byte. Pair k (for i = 2k+1) covers entries 8k to
			' 8k+7, most significant bit first, so a second pair with value 1 sets only entry 15.
			For i = 1 To Len(rB) Step 2
				ibyte = EVTEXPORT1.valHexStrB(Mid(rB, i, 2))
				For ii = 0 To 7
					idx = (((i - 1) \ 2) * 8) + ii
					If (ibyte And xbit(ii)) > 0 Then
						EventExportOk(idx) = True
					End If
				Next ii
			Next i
		End If
		
		erLogOk(1) = EventExportOk(EV319)
		erLogOk(2) = EventExportOk(318)
		erLogOk(3) = EventExportOk(317)
		erLogOk(4) = EventExportOk(316)
		erLogOk(5) = EventExportOk(315)
		
		' Both the all-set and the some-set cases give False, so the flag is True only when all
		' five switches are off.
		If erLogOk(1) And erLogOk(2) And erLogOk(3) And erLogOk(4) And erLogOk(5) Then
			EvtFilterAllActive = False
		Else
			If erLogOk(1) Or erLogOk(2) Or erLogOk(3) Or erLogOk(4) Or erLogOk(5) Then
				EvtFilterAllActive = False
			Else
				EvtFilterAllActive = True
			End If
		End If
		
		EvtFilterString = ""
		For i = 1 To 5
			If i > 1 Then EvtFilterString = EvtFilterString & ","
			' CInt(True) is -1 in VB, so Abs turns each flag into a digit 1 or 0.
			EvtFilterString = EvtFilterString & System.Math.Abs(CInt(erLogOk(i)))
		Next i
		
		Get_EventFilterData = True
	End Function
	
	''' <summary>
	''' Computes the export cutoff MaxDeleteDate from the retention setting "S2" and shows it,
	''' together with the filter state, in lblInfo. It returns False when a config read or the date
	''' query reports truncation; Load closes the form in that case.
	''' </summary>
	Private Function Get_MaxDeleteDate() As Boolean
		Dim d1, m1, y1, d2, m2, y2, ndays As Integer
		Dim rB, s1 As String
		Dim DataTruncated As Boolean
		
		EVTEXPORT1.MaxListMonths = EVTEXPORT1.valI(EVTEXPORT1.Read_VarConfig("S2", DataTruncated))
		If DataTruncated Then Exit Function
		
		' Clamps the retention to 0 through 24 months; a negative value becomes 3.
		If EVTEXPORT1.MaxListMonths < 0 Then EVTEXPORT1.MaxListMonths = 3
		If EVTEXPORT1.MaxListMonths > 24 Then EVTEXPORT1.MaxListMonths = 24
		
		' Months are counted as 30 days, so 3 months gives 90 days before the database's current
		' date.
		ndays = EVTEXPORT1.MaxListMonths * 30
		' The same "now minus n days" is requested in each engine's own syntax: MSSQL needs no
		' table, Firebird selects from rdb$database, and the remaining engine uses date(now(*) -
		' n).
		If DATABASE.USE_MSSQL Then
			s1 = EVTEXPORT1.Get_Field("", USINGX.using1I("current_timestamp - #", ndays), "", DataTruncated)
		ElseIf DATABASE.USE_FBSQL Then 
			s1 = EVTEXPORT1.Get_Field("rdb$database", USINGX.using1I("current_timestamp - #", ndays), "", DataTruncated)
		Else 
			s1 = EVTEXPORT1.Get_Field("", USINGX.using1I("date(now(*) - #)", ndays), "", DataTruncated)
		End If
		If DataTruncated Then Exit Function
		
		' Expects the result to start with "yyyy-mm-dd"; year, month and day are taken from
		' positions 1, 6 and 9.
		y1 = EVTEXPORT1.valI(Mid(s1, 1, 4))
		m1 = EVTEXPORT1.valI(Mid(s1, 6, 2))
		d1 = EVTEXPORT1.valI(Mid(s1, 9, 2))
		' With 0 months the cutoff is the start of the current hour on today's date; otherwise it
		' is midnight at the start of the computed day.
		If ndays = 0 Then
			MaxDeleteDate = Mid(s1, 1, 10) & " " & Mid(TimeString, 1, 2) & ":00:00"
		Else
			MaxDeleteDate = Mid(s1, 1, 10) & " 00:00:00"
		End If
		
		' Reformats the cutoff for display as dd.mm.yyyy hh:mm, for example "05.03.2024 00:00".
		s1 = EVTEXPORT1.str0(d1, 2) & "." & EVTEXPORT1.str0(m1, 2) & "." & y1 & " " & Mid(MaxDeleteDate, 12, 5)
		
		rB = USINGX.using1S(EVTEXPORT1.lg(2), s1)
		s1 = "(" & USINGX.using1S(EVTEXPORT1.lg(3), EvtFilterString) & ")"
		rB = rB & vbNewLine & vbNewLine & s1
		
		If EvtFilterAllActive Then
			s1 = "(" & EVTEXPORT1.lg(4) & ")"
			rB = rB & vbNewLine & s1
		End If
		
		lblInfo.Text = rB
		
		Get_MaxDeleteDate = True
	End Function
	
	''' <summary>
	''' Lets the user create a new target file by copying the template (EVT5_DB0 from the
	''' application directory) to a chosen location, then remembers that directory under "C5". It
	''' returns the new full path, or an empty result when the user cancels, declines, or the copy
	''' fails.
	''' </summary>
	Private Function EvtDbNew() As String
		Dim FileName, s1, s2, s3, s4, rB, xdir As String
		Dim rc As Boolean
		Dim resp As System.Windows.Forms.DialogResult
		
		cDlg1Save.Title = EVTEXPORT1.lg(5) & " ..."
		
		s1 = USINGX.using1S("# (" & EVTEXPORT1.EVT5_DB & ")|" & EVTEXPORT1.EVT5_DB, EVTEXPORT1.lg(6))
		cDlg1Save.Filter = s1
		cDlg1Save.OverwritePrompt = False
		cDlg1Save.CheckPathExists = True
		cDlg1Save.RestoreDirectory = True
		cDlg1Save.FileName = EVTEXPORT1.EVT5_DB
		cDlg1Save.InitialDirectory = EVTEXPORT1.Extract_Pathname(EvtDbPath)
		
		' Repeats the save dialog until the chosen name ends with EVT5_DB and no file of that name
		' exists yet, so an existing target file is never overwritten here; Cancel leaves at once.
		Do 
			resp = cDlg1Save.ShowDialog
			rc = (resp = System.Windows.Forms.DialogResult.Cancel)
			If rc Then
				EvtDbNew = ""
				Exit Function
			End If
			
			' The comparison only checks the end of the path, so any directory is accepted as long
			' as the file name matches.
			s1 = Strings.Right(cDlg1Save.FileName, Len(EVTEXPORT1.EVT5_DB))
			If Not EVTEXPORT1.StrEqual(s1, EVTEXPORT1.EVT5_DB) Then
				s3 = USINGX.using1S(EVTEXPORT1.lg(7), EVTEXPORT1.AddChr34(EVTEXPORT1.EVT5_DB))
				Call EVTEXPORT1.MsgBox1(s3, MsgBoxStyle.Exclamation, "")
				cDlg1Save.FileName = EVTEXPORT1.EVT5_DB
			Else
				If Not EVTEXPORT1.FileExists(cDlg1Save.FileName, False) Then Exit Do
				s3 = USINGX.using1S(EVTEXPORT1.lg(8), EVTEXPORT1.AddChr34(cDlg1Save.FileName)) & vbNewLine
				s3 = s3 & EVTEXPORT1.lg(9)
				Call EVTEXPORT1.MsgBox1(s3, MsgBoxStyle.Information, "")
			End If
		Loop 
		
		On Error GoTo 0
		
		xdir = EVTEXPORT1.Extract_Pathname(cDlg1Save.FileName)
		s3 = USINGX.using1S(EVTEXPORT1.lg(10), EVTEXPORT1.AddChr34(xdir))
		' The directory is confirmed separately before copying; any answer other than Yes returns
		' an empty result without creating a file.
		If EVTEXPORT1.MsgBox1(s3, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then
			EvtDbNew = ""
			Exit Function
		End If
		
		' Errors from FileCopy jump to the handler, which shows the source and destination and
		' returns without a name.
		On Error GoTo Exit_EvtDbNew
		
		s3 = EVTEXPORT1.AppDir & EVTEXPORT1.EVT5_DB0
		s4 = cDlg1Save.FileName
		FileCopy(s3, s4)
		On Error GoTo 0
		' Short wait after the copy before the success message and the config write.
		Call EVTEXPORT1.pause(600)
		
		s3 = USINGX.using1S(EVTEXPORT1.lg(11), s4)
		Call EVTEXPORT1.MsgBox1(s3, MsgBoxStyle.Information, "")
		
		' EvtDbPath keeps only the directory, with a trailing backslash, because the file name is
		' always EVT5_DB.
		EvtDbPath = xdir
		Call EVTEXPORT1.AddBS(EvtDbPath)
		Call EVTEXPORT1.Write_VarConfig("C5", EVTEXPORT1.AddHk(EvtDbPath), True)
		
		EvtDbNew = cDlg1Save.FileName
Done_EvtDbNew: 
		Exit Function
		
Exit_EvtDbNew: 
		s3 = s3 & " -> " & s4
		Call EVTEXPORT1.Display_ErrMsg(Err, Me.Name, "EvtDbNew", s3, False)
		Resume Done_EvtDbNew
	End Function
	
	''' <summary>
	''' Shows an open dialog limited to files named EVT5_DB, stores the chosen directory under "C5",
	''' and returns the full path, or an empty result on Cancel.
	''' </summary>
	Private Function EvtDbSearch() As String
		Dim s1, s2, rB As String
		Dim resp As System.Windows.Forms.DialogResult
		Dim rc As Boolean
		
		cDlg1Open.Title = EVTEXPORT1.lg(12) & " ..."
		
		s1 = "# (" & EVTEXPORT1.EVT5_DB & ")|" & EVTEXPORT1.EVT5_DB
		cDlg1Open.Filter = USINGX.using1S(s1, EVTEXPORT1.lg(6))
		cDlg1Open.ShowReadOnly = False
		cDlg1Open.CheckFileExists = True
		cDlg1Open.CheckPathExists = True
		cDlg1Open.RestoreDirectory = True
		cDlg1Open.FileName = EVTEXPORT1.EVT5_DB
		cDlg1Open.InitialDirectory = EVTEXPORT1.Extract_Pathname(EvtDbPath)
		
		Do 
			resp = cDlg1Open.ShowDialog
			rc = (resp = System.Windows.Forms.DialogResult.Cancel)
			If rc Then
				EvtDbSearch = ""
				Exit Function
			End If
			
			' Any other file name is rejected with a message, and the dialog reopens preset to
			' EVT5_DB.
			s1 = Strings.Right(cDlg1Open.FileName, Len(EVTEXPORT1.EVT5_DB))
			If EVTEXPORT1.StrEqual(s1, EVTEXPORT1.EVT5_DB) Then Exit Do
			
			s2 = USINGX.using1S(EVTEXPORT1.lg(7), EVTEXPORT1.AddChr34(EVTEXPORT1.EVT5_DB))
			Call EVTEXPORT1.MsgBox1(s2, MsgBoxStyle.Exclamation, "")
			cDlg1Open.FileName = EVTEXPORT1.EVT5_DB
		Loop 
		
		EvtDbPath = EVTEXPORT1.Extract_Pathname(cDlg1Open.FileName)
		Call EVTEXPORT1.AddBS(EvtDbPath)
		Call EVTEXPORT1.Write_VarConfig("C5", EVTEXPORT1.AddHk(EvtDbPath), True)
		EvtDbSearch = cDlg1Open.FileName
	End Function
	
	''' <summary>
	''' Looks up SystemDatum for the rows at EvtMinLfdnr and EvtMaxLfdnr in the target and stores
	''' them as DateDbToInt32 values. It relies on EvtGetMinMaxLfdnr having run first, and returns
	''' False only when a select fails.
	''' </summary>
	Private Function EvtGetMinMaxSysDate() As Boolean
		Dim rc, last, MoreDataAvailable As Boolean
		Dim icnt, xcount, maxrec As Integer
		Dim xField, xWhere, xGroup, xOrder, xTable As String
		Dim xRecord(,) As String
		
		' An empty target (minimum LfdNr 0) needs no lookup, and both dates become 0.
		If EvtMinLfdnr = 0 Then
			EvtMinSysDate = 0
			EvtMaxSysDate = 0
			EvtGetMinMaxSysDate = True
			Exit Function
		End If
		
		maxrec = 1
		icnt = 1
		ReDim xRecord(maxrec, icnt)
		
		xTable = "quadalin.Ereignisse"
		xField = "SystemDatum"
		
		xWhere = "LfdNr=" & EvtMinLfdnr
		xGroup = ""
		xOrder = ""
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		
		If xcount = 0 Then
			EvtMinSysDate = 0
		Else
			' Only the first 10 characters (the date part) are converted.
			EvtMinSysDate = DateDbToInt32(Mid(xRecord(1, 1), 1, 10))
		End If
		
		xWhere = "LfdNr=" & EvtMaxLfdnr
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		
		If xcount = 0 Then
			EvtMaxSysDate = 0
		Else
			EvtMaxSysDate = DateDbToInt32(Mid(xRecord(1, 1), 1, 10))
		End If
		
		Erase xRecord
		EvtGetMinMaxSysDate = True
	End Function
	
	''' <summary>
	''' Copies into the target's Ereignis_Nummern every event-number row from the source that the
	''' target does not yet have. It first marks the numbers already in the target, then for each
	''' missing number with xLogNr &gt;= 0 reads the full source row, switches to the target,
	''' inserts it and commits. It leaves the target connection current.
	''' </summary>
	Private Function EvtGetEventDesc() As Boolean
		Dim i, ii, xcount, maxrec As Integer
		Dim rc, last, DbTruncated, MoreDataAvailable As Boolean
		Dim old(319) As Boolean
		Dim sqlstr As String
		Dim xTable, xField, xWhere, xGroup, xOrder As String
		Dim xRecord(,) As String
		Dim ErsCount, ErsVal As Integer
		
		xTable = "quadalin.Ereignis_Nummern"
		xField = "EreignisNr"
		xWhere = ""
		xGroup = ""
		xOrder = "EreignisNr"
		' Counts on whichever connection is current; cmdOk_Click calls this while the target
		' connection is active.
		If Not SelectCountFromTable(xTable, xWhere, ErsCount) Then
			Erase xRecord
			Exit Function
		ElseIf ErsCount > 0 Then 
			maxrec = 1
			ReDim xRecord(ErsCount, maxrec)
			If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, ErsCount, maxrec, xRecord, xcount, MoreDataAvailable, rc) Then
				Erase xRecord
				Exit Function
			End If
			
			For i = 1 To xcount
				ErsVal = EVTEXPORT1.valI(xRecord(i, 1))
				' Only numbers 0 through 319 can be marked; other values read from the target are
				' ignored.
				If ErsVal >= 0 And ErsVal <= EV319 Then
					old(ErsVal) = True
				End If
			Next 
			
			Erase xRecord
		End If
		
		For ii = 0 To UBound(EVTEXPORT1.xLogNr)
			
			If EVTEXPORT1.xLogNr(ii) >= 0 Then
				If Not old(ii) Then
					' The row data comes from the source, so each missing number switches to
					' "Els4ExportCon" first.
					If Not SetDbConnection("Els4ExportCon") Then
						Erase xRecord
						Exit Function
					End If
					
					xField = "*"
					' Here the where text includes the keyword, because ReadXRowsXFields is called
					' directly. The call passes 13 as the column count and 1 as the row count;
					' when DbTruncated comes back set, that number is skipped.
					xWhere = "where EreignisNr=" & ii
					ErsCount = 1
					maxrec = 13
					ReDim xRecord(ErsCount, maxrec)
					If Not ReadXRowsXFields(xTable, xField, xWhere, "", maxrec, ErsCount, xRecord, 100, DbTruncated, xcount, MoreDataAvailable) Then
						Erase xRecord
						Exit Function
					ElseIf DbTruncated Then 
						Continue For
					End If
					
					sqlstr = EVTEXPORT1.AddHk(xRecord(1, 1))
					
					' Builds the values list in column order: column 1 through AddHk, column 12 as
					' a date/time literal via Convert_DateTime, and every other column quoted or
					' NULL via EncloseOrNull.
					For i = 2 To maxrec
						If i = 12 Then
							sqlstr = sqlstr & "," & DATABASE.Convert_DateTime(xRecord(1, i))
						Else
							sqlstr = sqlstr & "," & EVTEXPORT1.EncloseOrNull(xRecord(1, i))
						End If
					Next 
					
					Erase xRecord
					
					If Not SetDbConnection(EVT5X_CON) Then
						EvtGetEventDesc = False
						Exit Function
					End If
					
					' Each missing number is inserted and committed on its own, so rows added
					' before a later failure stay in the target.
					If Not InsertIntoTable(xTable, sqlstr, 0, DbTruncated) Then Exit Function
					If Not CommitCommand() Then
						EvtGetEventDesc = False
						Exit Function
					End If
				End If
			End If
		Next ii
		
		EvtGetEventDesc = True
	End Function
	
	''' <summary>
	''' Reads min(LfdNr) and max(LfdNr) from the target's Ereignisse into EvtMinLfdnr and
	''' EvtMaxLfdnr. When no row comes back, both are set to 0 and the function still succeeds.
	''' </summary>
	Private Function EvtGetMinMaxLfdnr() As Boolean
		Dim rc, last, MoreDataAvailable As Boolean
		Dim icnt, xcount, maxrec As Integer
		Dim xField, xWhere, xGroup, xOrder, xTable As String
		Dim xRecord(,) As String
		
		xTable = "quadalin.Ereignisse"
		xField = "min(LfdNr)"
		xWhere = ""
		xGroup = ""
		xOrder = ""
		maxrec = 1
		icnt = 1
		ReDim xRecord(maxrec, icnt)
		
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		ElseIf xcount = 0 Then 
			EvtMinLfdnr = 0
			EvtMaxLfdnr = 0
			Erase xRecord
			EvtGetMinMaxLfdnr = True
			Exit Function
		End If
		
		EvtMinLfdnr = EVTEXPORT1.valI(xRecord(1, 1))
		xField = "max(LfdNr)"
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		If xcount = 0 Then
			EvtMaxLfdnr = 0
		Else
			EvtMaxLfdnr = EVTEXPORT1.valI(xRecord(1, 1))
		End If
		Erase xRecord
		EvtGetMinMaxLfdnr = True
	End Function
	
	''' <summary>
	''' Reads the single EVT_Config row of the target, loading EvtEreigCnt and taking Kunden_Name
	''' from it. A target without that row gets one inserted and committed, with AnlagenNr, a count
	''' of 0 and the local customer name.
	''' </summary>
	Private Function EvtHandleEvtConfig() As Boolean
		Dim icnt, xcount, maxrec As Integer
		Dim rc, last, MoreDataAvailable, DataTruncated As Boolean
		Dim s1, sqlstr, xTable, xField, xWhere, xGroup, xOrder As String
		Dim xRecord(,) As String
		
		xTable = "quadalin.EVT_Config"
		xField = "AnlagenNr,EreigCnt,Kunden_Name"
		xWhere = ""
		xGroup = ""
		xOrder = ""
		maxrec = 1
		icnt = 3
		ReDim xRecord(maxrec, icnt)
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		
		If xcount = 0 Then
			Erase xRecord
			sqlstr = EVTEXPORT1.ANLAGEN_NR & "," & "0" & "," & EVTEXPORT1.AddHk(EVTEXPORT1.KUNDEN_NAME)
			rc = InsertIntoTable(xTable, sqlstr, 0, DataTruncated)
			If rc Then rc = CommitCommand()
			EvtEreigCnt = 0
			EvtHandleEvtConfig = rc
			Exit Function
		End If
		
		' The target must belong to the same AnlagenNr as this installation; on a mismatch a
		' message is shown and False is returned, which aborts the run in cmdOk_Click.
		rc = (xRecord(1, 1) = CStr(EVTEXPORT1.ANLAGEN_NR))
		
		If Not rc Then
			s1 = USINGX.using2S(EVTEXPORT1.lg(13), xRecord(1, 1), CStr(EVTEXPORT1.ANLAGEN_NR))
			Call EVTEXPORT1.MsgBoxDbg(s1, MsgBoxStyle.Exclamation, "")
		End If
		
		EvtEreigCnt = EVTEXPORT1.valI(xRecord(1, 2))
		' The customer name stored in the target replaces the value held in
		' EVTEXPORT1.KUNDEN_NAME.
		EVTEXPORT1.KUNDEN_NAME = xRecord(1, 3)
		
		Erase xRecord
		EvtHandleEvtConfig = rc
	End Function
	
	''' <summary>
	''' Reads one column of Device_OtherData for a device and reader index, through Get_Field on the
	''' current connection. An empty result is replaced by DefaultValue, and the function returns
	''' False only when Get_Field reports truncation.
	''' </summary>
	Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, ByRef xdata As String, ByVal DefaultValue As String) As Boolean
		Dim xTable, xWhere, s1 As String
		Dim DataTruncated As Boolean
		
		xTable = "quadalin.Device_OtherData"
		xWhere = "where (DeviceNr=" & DeviceNr & " and LeserIdx=" & LeserIdx & ")"
		xdata = EVTEXPORT1.Get_Field(xTable, xfield, xWhere, DataTruncated)
		If DataTruncated Then Exit Function
		
		If xdata = "" Then xdata = DefaultValue
		Get_DeviceOtherData = True
	End Function
	
	''' <summary>
	''' Makes sure the target's Devices table has a row for DeviceNr holding the current DeviceTyp,
	''' LeserNr, DeviceDesc and MandantNr: it inserts a missing row, updates a differing one, and
	''' leaves a matching one alone.
	''' </summary>
	Private Function EvtHandleDevices() As Boolean
		Dim rc, last, MoreDataAvailable, DataTruncated As Boolean
		Dim xInt, maxrec, icnt, xcount As Integer
		Dim sqlstr, xTable, xField, xWhere, xGroup, xOrder As String
		Dim xRecord(,) As String
		
		' Events without a device (DeviceNr 0) need no device row.
		xInt = EVTEXPORT1.valI(DeviceNr)
		If xInt = 0 Then
			EvtHandleDevices = True
			Exit Function
		End If
		
		xTable = "quadalin.Devices"
		xField = "DeviceTyp,LeserNr,Beschreibung,MandantNr"
		xWhere = "DeviceNr=" & DeviceNr
		xGroup = ""
		xOrder = ""
		maxrec = 1
		icnt = 4
		ReDim xRecord(maxrec, icnt)
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		
		If xcount = 0 Then
			Erase xRecord
			sqlstr = DeviceNr & "," & AddHk(DeviceTyp) & "," & EncloseOrNull(LeserNr) & "," & AddHk(DeviceDesc) & "," & MandantNr
			' The insert may return -194, which comes back through DataTruncated. In that case the
			' MandantNr is first inserted into Mandanten, and the device insert is then repeated
			' without a tolerated code.
			rc = InsertIntoTable(xTable, sqlstr, -194, DataTruncated)
			If rc And DataTruncated Then
				rc = InsertIntoTable("quadalin.Mandanten", MandantNr, 0, DataTruncated)
				If rc Then
					rc = InsertIntoTable(xTable, sqlstr, 0, DataTruncated)
				End If
			End If
			EvtHandleDevices = rc
			Exit Function
		End If
		
		' All four stored columns must equal the current values as strings; any difference leads
		' to a full update of the four columns.
		rc = (xRecord(1, 1) = DeviceTyp)
		If rc Then rc = (xRecord(1, 2) = LeserNr)
		If rc Then rc = (xRecord(1, 3) = DeviceDesc)
		If rc Then rc = (xRecord(1, 4) = MandantNr)
		Erase xRecord
		If rc Then
			EvtHandleDevices = True
			Exit Function
		End If
		
		xField = "DeviceTyp=" & AddHk(DeviceTyp) & ","
		xField = xField & "LeserNr=" & EncloseOrNull(LeserNr) & ","
		xField = xField & "Beschreibung=" & AddHk(DeviceDesc) & ","
		xField = xField & "MandantNr=" & MandantNr
		
		EvtHandleDevices = UpdateTable(xTable, xField, xWhere, 0, DataTruncated)
	End Function
	
	''' <summary>
	''' Finds or creates the target's Ereignis_Infos row for the current StammNr, KartenNr,
	''' EreignisInfo and MandantNr, and sets EreignisInfoNr to that row's number.
	''' EvtHandleEreignisInfoDevices and EvtHandleEreignisse therefore write the target's number,
	''' not necessarily the source's.
	''' </summary>
	Private Function EvtHandleEreignisInfos() As Boolean
		Dim rc, last, MoreDataAvailable, DataTruncated, ab As Boolean
		Dim i, maxrec, icnt, xcount As Integer
		Dim sqlstr, xTable, xField, xWhere, xGroup, xOrder, s1 As String
		Dim xRecord(,) As String
		
		xTable = "quadalin.Ereignis_Infos"
		xField = "EreignisDatum,EreignisInfoNr"
		xWhere = "StammNr=" & StammNr
		xWhere = xWhere & " and KartenNr=" & AddHk(KartenNr)
		xWhere = xWhere & " and EreignisInfo=" & AddHk(EreignisInfo)
		' A source number of "0" also matches a target row with MandantNr 0; any other number
		' requires the exact MandantNr.
		If EreignisInfoNr = "0" Then
			xWhere = xWhere & USINGX.using1S(" and MandantNr in (0,#)", MandantNr)
		Else
			xWhere = xWhere & " and MandantNr=" & MandantNr
		End If
		xGroup = ""
		xOrder = ""
		icnt = 1
		maxrec = 2
		ReDim xRecord(icnt, maxrec)
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, icnt, maxrec, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		
		' A new row gets the next free number: if the largest existing number is 41, the new one
		' is 42, and an empty table yields 1 if valI of an empty value is 0.
		If xcount = 0 Then
			xField = "max(EreignisInfoNr)"
			xWhere = ""
			icnt = 1
			maxrec = 1
			ReDim xRecord(icnt, maxrec)
			If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, icnt, maxrec, xRecord, xcount, MoreDataAvailable, rc) Then
				Erase xRecord
				Exit Function
			End If
			
			i = EVTEXPORT1.valI(xRecord(1, 1)) + 1
			EreignisInfoNr = i
			
			sqlstr = EreignisInfoNr & "," & DATABASE.Convert_DateTime(EreignisDatum) & "," & StammNr & "," & AddHk(KartenNr) & ","
			sqlstr = sqlstr & AddHk(EreignisInfo) & "," & MandantNr
			
			' Uses the same -194 and Mandanten retry as EvtHandleDevices.
			If Not InsertIntoTable(xTable, sqlstr, -194, DataTruncated) Then
				Erase xRecord
				Exit Function
			End If
			
			If DataTruncated Then
				
				If Not InsertIntoTable("quadalin.Mandanten", MandantNr, 0, DataTruncated) Then
					Erase xRecord
					Exit Function
				End If
				
				If Not InsertIntoTable(xTable, sqlstr, 0, DataTruncated) Then
					Erase xRecord
					Exit Function
				End If
				
			End If
			
		Else
			
			' For an existing row, the target's number is adopted.
			If xRecord(1, 2) <> EreignisInfoNr Then
				
				i = EVTEXPORT1.valI(xRecord(1, 2))
				EreignisInfoNr = i
				
			End If
			
			' The update sets EreignisDatum to this event's date. When the stored date is not
			' empty, it does so only where the stored date is older, so the row keeps the latest
			' date seen.
			s1 = "EreignisInfoNr=" & EreignisInfoNr
			
			xWhere = DATABASE.Convert_DateTime(EreignisDatum)
			If xRecord(1, 1) <> "" Then
				s1 = s1 & " and EreignisDatum < " & xWhere
			End If
			
			xField = "EreignisDatum=" & xWhere
			
			If Not UpdateTable(xTable, xField, s1, 100, DataTruncated) Then
				Erase xRecord
				Exit Function
			End If
			
		End If
		
		Erase xRecord
		EvtHandleEreignisInfos = True
	End Function
	
	''' <summary>
	''' Adds the link between EreignisInfoNr and DeviceNr to Ereignis_Info_Devices unless it already
	''' exists; events without a device are skipped. It must run after EvtHandleEreignisInfos has
	''' settled EreignisInfoNr.
	''' </summary>
	Private Function EvtHandleEreignisInfoDevices() As Boolean
		Dim rc, last, MoreDataAvailable, DataTruncated As Boolean
		Dim maxrec, icnt, xcount As Integer
		Dim sqlstr, xTable, xField, xWhere, xGroup, xOrder As String
		Dim xRecord(,) As String
		
		If EVTEXPORT1.valI(DeviceNr) = 0 Then
			EvtHandleEreignisInfoDevices = True
			Exit Function
		End If
		
		xTable = "quadalin.Ereignis_Info_Devices"
		xField = "EreignisInfoNr"
		xWhere = "DeviceNr=" & DeviceNr & " and EreignisInfoNr=" & EreignisInfoNr
		xGroup = ""
		xOrder = ""
		maxrec = 1
		icnt = 1
		ReDim xRecord(maxrec, icnt)
		If Not SelectRecordsFromTable(xTable, xField, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
			Erase xRecord
			Exit Function
		End If
		Erase xRecord
		
		If xcount <> 0 Then
			EvtHandleEreignisInfoDevices = True
			Exit Function
		End If
		
		sqlstr = EreignisInfoNr & "," & DeviceNr
		EvtHandleEreignisInfoDevices = InsertIntoTable(xTable, sqlstr, 0, DataTruncated)
	End Function
	
	''' <summary>
	''' Inserts the current event into the target's Ereignisse and increments EvtCfg's EreigCnt,
	''' counting the event in ExportCount. If a row with the same LfdNr already exists and matches
	''' in SystemDatum, EreignisDatum, EreignisNr and EreignisInfoNr, it counts a duplicate in
	''' DuplicateCount and succeeds. A row that differs ends in a message and a False result.
	''' </summary>
	Private Function EvtHandleEreignisse(ByRef ExportCount As Integer, ByRef DuplicateCount As Integer) As Boolean
		Dim rc, last, MoreDataAvailable, DataTruncated As Boolean
		Dim icnt, maxrec, xcount As Integer
		Dim s1, sqlstr, xTable, xWhere, xGroup, xOrder As String
		Dim xRecord(,) As String
		Dim x1, x2 As String
		
		xTable = "quadalin.Ereignisse"
		sqlstr = LfdNr & "," & DATABASE.Convert_DateTime(SystemDatum) & ","
		sqlstr = sqlstr & DATABASE.Convert_DateTime(EreignisDatum) & ","
		sqlstr = sqlstr & EreignisNr & "," & EreignisLogNr & ","
		sqlstr = sqlstr & DeviceNr & "," & AddHk(DeviceTyp) & "," & AddHk(DeviceSerienNr) & ","
		sqlstr = sqlstr & EncloseOrNull(LeserNr) & "," & EncloseOrNull(DeviceDesc) & ","
		sqlstr = sqlstr & StammNr & "," & AddHk(TransponderTyp) & "," & AddHk(TransponderSNr) & ","
		sqlstr = sqlstr & EncloseOrNull(KartenNr) & "," & EreignisInfoNr & ","
		sqlstr = sqlstr & ZE_Buchung & "," & MandantNr
		
		' -193 is the tolerated code reported through DataTruncated, and it leads to the
		' comparison with the stored row.
		If Not InsertIntoTable(xTable, sqlstr, -193, DataTruncated) Then
			Exit Function
		ElseIf DataTruncated Then 
			s1 = "SystemDatum,EreignisDatum,EreignisNr,EreignisInfoNr"
			xWhere = "LfdNr=" & LfdNr
			xGroup = ""
			xOrder = ""
			maxrec = 1
			icnt = 4
			ReDim xRecord(maxrec, icnt)
			If Not SelectRecordsFromTable(xTable, s1, xWhere, xGroup, xOrder, maxrec, icnt, xRecord, xcount, MoreDataAvailable, rc) Then
				Erase xRecord
				Exit Function
			End If
			
			' Date/time values are compared on their first 19 characters only, so a difference in
			' fractional seconds still counts as a duplicate.
			x1 = Mid(xRecord(1, 1), 1, 19)
			x2 = Mid(SystemDatum, 1, 19)
			If x1 = x2 Then
				x1 = Mid(xRecord(1, 2), 1, 19)
				x2 = Mid(EreignisDatum, 1, 19)
				If x1 = x2 Then
					x1 = xRecord(1, 3)
					x2 = EreignisNr
					If x1 = x2 Then
						x1 = xRecord(1, 4)
						x2 = EreignisInfoNr
						If x1 = x2 Then
							Erase xRecord
							DuplicateCount = DuplicateCount + 1
							EvtHandleEreignisse = True
							Exit Function
						End If
					End If
				End If
			End If
			
			Erase xRecord
			s1 = "Data error between tables: [els5]Ereignisse and [evt5]Ereignisse.!"
			lblInfo.Text = s1
			Call EVTEXPORT1.MsgBoxDbg(s1, MsgBoxStyle.Exclamation, "")
			' In automatic mode nobody answers the message, so a pause gives the text time to stay
			' visible before the run is aborted.
			If DO_AUTOMODE Then Call EVTEXPORT1.pause(2000)
		Else
			xTable = "quadalin.EVT_Config"
			xWhere = ""
			' The count in EVT_Config rises with each new event and is read back as EvtEreigCnt on
			' the next run.
			x1 = "EreigCnt = EreigCnt + 1"
			If Not UpdateTable(xTable, x1, xWhere, 0, DataTruncated) Then Exit Function
			ExportCount = ExportCount + 1
			EvtHandleEreignisse = True
		End If
	End Function
	
	''' <summary>
	''' Connects through the sqlany4 object and returns True on success. An error whose low 16 bits
	''' are 10000 and whose source equals IgnoreRet sets IgnoreRetDone and returns False without a
	''' message. Every other error shows a message that includes the database name and returns
	''' False.
	''' </summary>
	Private Function ConnectDatabase(ByVal xDb As String, ByVal xCon As String, ByVal xName As String, ByVal xCode As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
		Dim xNum, xError As Integer
		Dim xSource, xDescription As String
		
		IgnoreRetDone = False
		On Error GoTo Exit_ConnectDatabase
		
		sqlany.Connect(xDb, xCon, xName, xCode)
		ConnectDatabase = True
Done_ConnectDatabase: 
		Exit Function
		
Exit_ConnectDatabase: 
		' Only the low 16 bits of the error number are compared, for example 10000.
		xNum = Err.Number And 65535
		xSource = Err.Source
		xDescription = Err.Description
		
		If xNum = 10000 Then
			Select Case xSource
				
				Case CStr(IgnoreRet)
					IgnoreRetDone = True
					Resume Done_ConnectDatabase
				' For source "-103" the message text is replaced by the localized text lg(14).
				Case "-103"
					xDescription = vbNewLine & EVTEXPORT1.lg(14)
			End Select
		End If
		
		Call EVTEXPORT1.MsgBoxDbg(xDb & vbNewLine & "Connect database failed." & vbNewLine & xDescription, MsgBoxStyle.Exclamation, "")
		Resume Done_ConnectDatabase
	End Function
	
	''' <summary>
	''' Closes a target connection. On the Firebird and ODBC paths it also marks "Els4ExportCon" as
	''' active on success; the sqlany path leaves ActiveDbConnection unchanged. A failure on the
	''' sqlany path shows a message and returns False.
	''' </summary>
	Private Function DisconnectDatabase(ByVal CONName As String) As Boolean
		If USE_FBSQLEVT Then
			If DATABASE.EvtDisconnectQuadalin(CONName) Then
				ActiveDbConnection = "Els4ExportCon"
				DisconnectDatabase = True
			End If
			Exit Function
		End If
		
		If ConnectEVT5_ODBC Then
			If DATABASE.EvtDisconnectQuadalin(CONName) Then
				ActiveDbConnection = "Els4ExportCon"
				DisconnectDatabase = True
			End If
			Exit Function
		End If
		
		On Error GoTo Exit_DisconnectDatabase
		
		sqlany.Disconnect(CONName)
		DisconnectDatabase = True
Done_DisconnectDatabase: 
		Exit Function
		
Exit_DisconnectDatabase: 
		Call EVTEXPORT1.MsgBoxDbg("Disconnect database failed." & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Done_DisconnectDatabase
	End Function
	
	''' <summary>
	''' Returns in xcount the number of rows in xtable matching xwhere, through Get_Result on the
	''' Firebird and ODBC paths, or through sqlany otherwise. xwhere is passed as given to both
	''' paths.
	''' </summary>
	Private Function SelectCountFromTable(ByVal xtable As String, ByVal xwhere As String, ByRef xcount As Integer) As Boolean
		Dim s1 As String
		Dim DataTruncated As Boolean
		
		If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
			xcount = EVTEXPORT1.Get_Result(xtable, "count(*)", xwhere, DataTruncated)
			SelectCountFromTable = Not DataTruncated
			Exit Function
		End If
		
		On Error GoTo Exit_SelectCountFromTable
		
		xcount = sqlany.SelectCount(xtable, xwhere)
		SelectCountFromTable = True
Done_SelectCountFromTable: 
		Exit Function
		
Exit_SelectCountFromTable: 
		s1 = "<select count(*) from " & xtable
		If xwhere = "" Then
			s1 = s1 & ">"
		Else
			s1 = s1 & " where " & xwhere & ">"
		End If
		Call EVTEXPORT1.MsgBoxDbg("Select command failed." & vbNewLine & Err.Description & vbNewLine & vbNewLine & s1, MsgBoxStyle.Exclamation, "")
		Resume Done_SelectCountFromTable
	End Function
	
	''' <summary>
	''' Reads up to maxrec rows of maxcol columns into xRecord and returns the count read in xcount;
	''' callers pass clauses without the "where" and "order by" keywords. On the Firebird and ODBC
	''' paths the keywords are added here and xgroup is not used; only the sqlany path fills
	''' DataTruncated.
	''' </summary>
	Private Function SelectRecordsFromTable(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xgroup As String, ByVal xorder As String, ByVal maxrec As Integer, ByVal maxcol As Integer, ByRef xRecord(,) As String, ByRef xcount As Integer, ByRef MoreDataAvailable As Boolean, ByRef DataTruncated As Boolean) As Boolean
		Dim str As String
		
		If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
			str = xwhere
			If str <> "" Then xwhere = "where " & str
			str = xorder
			If str <> "" Then xorder = "order by " & str
			Dim EndOfData As Boolean
			' EVTEXPORT1.ReadXRowsXFields takes the column count before the row count, the reverse
			' of this function's parameter order.
			SelectRecordsFromTable = EVTEXPORT1.ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, xRecord, 100, EndOfData, xcount, MoreDataAvailable)
			Exit Function
		End If
		
		On Error GoTo Exit_SelectRecordsFromTable
		
		xcount = sqlany.SelectRecords(xtable, xfield, xwhere, xgroup, xorder, maxrec, maxcol, xRecord, MoreDataAvailable, DataTruncated)
		SelectRecordsFromTable = True
Done_SelectRecordsFromTable: 
		Exit Function
		
Exit_SelectRecordsFromTable: 
		str = "<select " & xfield & " from " & xtable
		If xwhere = "" Then
			str = str & ">"
		Else
			str = str & " where " & xwhere & ">"
		End If
		Call EVTEXPORT1.MsgBoxDbg("Select command failed." & vbNewLine & Err.Description & vbNewLine & vbNewLine & str, MsgBoxStyle.Exclamation, "")
		Resume Done_SelectRecordsFromTable
	End Function
	
	''' <summary>
	''' Inserts one row from a ready-made values list. The Firebird path strips the schema prefix
	''' from the table name through Remove_QuadaLin; the ODBC path keeps it. IgnoreRet and
	''' IgnoreRetDone are passed through on every path.
	''' </summary>
	Private Function InsertIntoTable(ByVal xtable As String, ByVal xvalues As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
		Dim str As String
		
		If USE_FBSQLEVT Then
			str = "insert into " & DATABASE.Remove_QuadaLin(xtable) & " values (" & xvalues & ")"
			InsertIntoTable = DATABASE.SQL_ExecInsertStatement("", "", str, IgnoreRet, IgnoreRetDone, "", -1, False)
			Exit Function
		End If
		
		If ConnectEVT5_ODBC Then
			str = "insert into " & xtable & " values (" & xvalues & ")"
			InsertIntoTable = DATABASE.SQL_ExecInsertStatement("", "", str, IgnoreRet, IgnoreRetDone, "", -1, False)
			Exit Function
		End If
		
		On Error GoTo Exit_InsertIntoTable
		
		sqlany.Insert(xtable, xvalues, IgnoreRet, IgnoreRetDone)
		InsertIntoTable = True
Done_InsertIntoTable: 
		Exit Function
		
Exit_InsertIntoTable: 
		Call EVTEXPORT1.MsgBoxDbg("Insert command failed." & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Done_InsertIntoTable
	End Function
	
	''' <summary>
	''' Builds "update table set ... [where ...]" with the same schema handling as InsertIntoTable;
	''' an empty xwhere updates every row, which EvtHandleEreignisse relies on for the single
	''' EVT_Config row.
	''' </summary>
	Private Function UpdateTable(ByVal xtable As String, ByVal xset As String, ByVal xwhere As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
		Dim str As String
		
		If USE_FBSQLEVT Then
			str = "update " & DATABASE.Remove_QuadaLin(xtable) & " set " & xset
			If xwhere <> "" Then str = str & " where " & xwhere
			UpdateTable = DATABASE.SQL_ExecUpdateStatement("", "", "", str, IgnoreRet, IgnoreRetDone, "", -1, False)
			Exit Function
		End If
		
		If ConnectEVT5_ODBC Then
			str = "update " & xtable & " set " & xset
			If xwhere <> "" Then str = str & " where " & xwhere
			UpdateTable = DATABASE.SQL_ExecUpdateStatement("", "", "", str, IgnoreRet, IgnoreRetDone, "", -1, False)
			Exit Function
		End If
		
		On Error GoTo Exit_UpdateTable
		
		sqlany.xUpdate(xtable, xset, xwhere, IgnoreRet, IgnoreRetDone)
		UpdateTable = True
Done_UpdateTable: 
		Exit Function
		
Exit_UpdateTable: 
		Call EVTEXPORT1.MsgBoxDbg("Update command failed." & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Done_UpdateTable
	End Function
	
	''' <summary>
	''' Runs a raw statement only on the sqlany path; on the Firebird and ODBC paths it returns
	''' False without doing anything. SetDbConnection calls it only on the sqlany path.
	''' </summary>
	Private Function ExecuteSQLCmd(ByVal SQLcmd As String) As Boolean
		Dim DataTruncated, rc As Boolean
		
		If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
			' do nothing
			Exit Function
		End If
		
		On Error GoTo Exit_ExecuteSQLCmd
		
		sqlany.ExecuteSQLCmd(SQLcmd, False, 0, DataTruncated)
		ExecuteSQLCmd = True
Done_ExecuteSQLCmd: 
		Exit Function
		
Exit_ExecuteSQLCmd: 
		Call EVTEXPORT1.MsgBoxDbg("ExecuteSQLCmd failed." & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Done_ExecuteSQLCmd
	End Function
	
	''' <summary>
	''' Commits the current connection: through DATABASE on the Firebird and ODBC paths, and through
	''' sqlany otherwise, where a failure shows a message and returns False.
	''' </summary>
	Private Function CommitCommand() As Boolean
		If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
			CommitCommand = DATABASE.Commit()
			Exit Function
		End If
		
		On Error GoTo Exit_CommitCommand
		
		sqlany.Commit()
		CommitCommand = True
Done_CommitCommand: 
		Exit Function
		
Exit_CommitCommand: 
		Call EVTEXPORT1.MsgBoxDbg("Commit command failed." & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Done_CommitCommand
	End Function
	
	Private Function RollbackCommand() As Boolean
		If USE_FBSQLEVT OrElse ConnectEVT5_ODBC Then
			RollbackCommand = DATABASE.Rollback()
			Exit Function
		End If
		
		On Error GoTo Exit_RollbackCommand
		
		sqlany.Rollback()
		RollbackCommand = True
Done_RollbackCommand: 
		Exit Function
		
Exit_RollbackCommand: 
		Call EVTEXPORT1.MsgBoxDbg("Rollback command failed." & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Done_RollbackCommand
	End Function
	
	''' <summary>
	''' Stops the SQL Anywhere server of the target with dbstop; on the Firebird target path it does
	''' nothing. With an empty name it runs "dbstop -x" without a name. Otherwise it checks up to
	''' four times, 100 ms apart, for a window titled DbName and returns as soon as none is found.
	''' All errors, including a failed Shell, are swallowed.
	''' </summary>
	Private Sub Stop_EVT5DB(ByVal DbName As String)
		Dim hWnd, cnt As Integer
		Dim xNull As String
		
		If USE_FBSQLEVT Then
			Exit Sub
		End If
		
		On Error GoTo Exit_Stop_db
		
		If DbName = "" Then
			Call Shell("dbstop -x", AppWinStyle.MinimizedNoFocus, False, -1)
			Exit Sub
		End If
		
		For cnt = 1 To 4
			Call EVTEXPORT1.pause(100)
			xNull = vbNullString
			hWnd = CONSTS.FindWindow(xNull, DbName)
			If hWnd = 0 Then Exit Sub
		Next cnt
		
		Call Shell("dbstop -x " & DbName, AppWinStyle.MinimizedNoFocus, False, -1)
Done_Stop_db: 
		Exit Sub
		
Exit_Stop_db: 
		Resume Done_Stop_db
	End Sub
	
	''' <summary>
	''' Makes DbCon the current connection and records it in ActiveDbConnection on success. Only the
	''' target on the sqlany path is switched with a "set connection" statement; every other case
	''' goes through DATABASE.SetConnection.
	''' </summary>
	Private Function SetDbConnection(ByVal DbCon As String) As Boolean
		Dim rc, MoreDataAvailable As Boolean
		Dim sqlstr As String
		
		If DbCon = EVT5X_CON Then
			If USE_FBSQLEVT Then
				rc = DATABASE.SetConnection(DbCon)
			ElseIf ConnectEVT5_ODBC Then 
				rc = DATABASE.SetConnection(DbCon)
			Else 
				sqlstr = "set connection " & DbCon
				rc = ExecuteSQLCmd(sqlstr)
			End If
		Else
			rc = DATABASE.SetConnection(DbCon)
		End If
		If rc Then
			ActiveDbConnection = DbCon
			SetDbConnection = True
		End If
	End Function
	
	''' <summary>
	''' Opens the configuration dialog with the current auto time and the five group switches, then
	''' stores any changes after OK: the maximum events ("I5"), the retention months ("S2"), the
	''' auto time ("S6") and the group filter ("C4"). The dialog is disposed afterwards, so the next
	''' opening starts from a fresh instance.
	''' </summary>
	Private Sub cmdConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfig.Click
		Dim resp As System.Windows.Forms.DialogResult
		Dim rB, xstr As String
		Dim MoreDataAvailable, DataTruncated As Boolean
		Dim ii, xint As Integer
		Dim x_STime, x_NTime, x_EvFilter As Boolean
		Dim sFileName As String
		Dim xitem As Short
		
		' Ignored while a run is in progress.
		If MousePointer <> 0 Then Exit Sub
		
		If DATABASE.USE_MSSQL Then
			'
		Else
			sFileName = Trim(txtEvtDb.Text)
			If sFileName = "" Then
				Call EnableFileControls(True)
				Beep()
				Call EVTEXPORT1.xSetFocus(txtEvtDb)
				Exit Sub
			End If
			If Not EVTEXPORT1.FileExists(sFileName, True) Then
				Call EnableFileControls(True)
				Call EVTEXPORT1.xSetFocus(txtEvtDb)
				Exit Sub
			End If
		End If
		
		MousePointer = 11 '= HOURGLASS
		
		With My.Forms.evtconfigF
			
			rB = EVTEXPORT1.Read_VarConfig("S6", DataTruncated)
			' A failed read leaves without disposing the dialog and goes straight to resetting the
			' cursor.
			If DataTruncated Then GoTo Reset_MousePointer
			
			If rB = "" Then
				
				.txtAutoTime.Text = ""
				.chkAutoMode.CheckState = System.Windows.Forms.CheckState.Unchecked
				.txtAutoTime.Visible = False
				
			Else
				
				' The auto time is stored as a number: 730, for example, becomes "0730" and then
				' "07:30".
				xint = EVTEXPORT1.valI(rB)
				rB = EVTEXPORT1.str0(xint, 4)
				xstr = Mid(rB, 1, 2) & ":" & Mid(rB, 3, 2)
				
				.txtAutoTime.Text = xstr
				.chkAutoMode.CheckState = System.Windows.Forms.CheckState.Checked
				.txtAutoTime.Visible = True
				
			End If
			
			.chkEventGroup(0).CheckState = EVTEXPORT1.CCheckState(System.Math.Abs(CInt(EventExportOk(EV319))))
			.chkEventGroup(1).CheckState = EVTEXPORT1.CCheckState(System.Math.Abs(CInt(EventExportOk(318))))
			.chkEventGroup(2).CheckState = EVTEXPORT1.CCheckState(System.Math.Abs(CInt(EventExportOk(317))))
			.chkEventGroup(3).CheckState = EVTEXPORT1.CCheckState(System.Math.Abs(CInt(EventExportOk(316))))
			.chkEventGroup(4).CheckState = EVTEXPORT1.CCheckState(System.Math.Abs(CInt(EventExportOk(315))))
			
			
			' Each switch's Tag remembers its initial state, so only actual changes are detected
			' after OK.
			For xitem = 0 To 4
				.chkEventGroup(xitem).Tag = CStr(CInt(.chkEventGroup(xitem).CheckState))
			Next 
			
		End With 'My.Forms.evtconfigF
		
		resp = My.Forms.evtconfigF.ShowDialog
		
		If resp = System.Windows.Forms.DialogResult.OK Then
			
			With My.Forms.evtconfigF
				
				xint = VB6.GetItemData(.cbMaxEvents, .cbMaxEvents.SelectedIndex)
				If xint <> EVTEXPORT1.MaxEvtEvents Then
					EVTEXPORT1.MaxEvtEvents = xint
					If Not EVTEXPORT1.Write_VarConfig("I5", CStr(EVTEXPORT1.MaxEvtEvents), True) Then
						GoTo Exit_cmdConfig_Click
					End If
				End If
				
				xint = VB6.GetItemData(.cbMonths, .cbMonths.SelectedIndex)
				If xint <> EVTEXPORT1.MaxListMonths Then
					EVTEXPORT1.MaxListMonths = xint
					If Not EVTEXPORT1.Write_VarConfig("S2", CStr(EVTEXPORT1.MaxListMonths), True) Then
						GoTo Exit_cmdConfig_Click
					End If
					' A changed retention changes the cutoff, so the info text must be rebuilt
					' even if the filter is unchanged.
					x_EvFilter = True
				End If
				
				If .chkAutoMode.CheckState = System.Windows.Forms.CheckState.Unchecked Then
					
					If (rB <> "") Then
						' Clearing the auto time writes "null" and sends the online command "ED1";
						' both happen only when a time was stored before.
						If Not EVTEXPORT1.Write_VarConfig("S6", "null", True) Then GoTo Exit_cmdConfig_Click
						If Not EVTEXPORT1.Send_OnlineCmd("ED1", True) Then GoTo Exit_cmdConfig_Click
					End If
					
				Else
					
					If rB <> .txtAutoTime.Tag.ToString Then
						rB = CStr(EVTEXPORT1.valI16(.txtAutoTime.Tag.ToString))
						If Not EVTEXPORT1.Write_VarConfig("S6", rB, True) Then GoTo Exit_cmdConfig_Click
						If Not EVTEXPORT1.Send_OnlineCmd("ED1", True) Then GoTo Exit_cmdConfig_Click
					End If
					
				End If
				
				For xitem = 0 To 4
					If .chkEventGroup(xitem).Tag.ToString <> CStr(CInt(.chkEventGroup(xitem).CheckState)) Then
						x_STime = True
						Exit For
					End If
				Next 
				
				' With unchanged switches the filter is not rewritten; control jumps straight to
				' refreshing the cutoff text, or skips that too when the months did not change.
				If Not x_STime Then
					If x_EvFilter Then GoTo UseFilterData
					GoTo Exit_cmdConfig_Click
				End If
				
				' The whole array is cleared and rebuilt from the five switches, then expanded
				' below to each event number according to its xLogNr group (0 to 4); numbers in
				' other groups stay False.
				System.Array.Clear(EventExportOk, 0, EventExportOk.Length)
				
				EventExportOk(EV319) = CBool((.chkEventGroup(0).CheckState = CheckState.Checked))
				EventExportOk(318) = CBool((.chkEventGroup(1).CheckState = CheckState.Checked))
				EventExportOk(317) = CBool((.chkEventGroup(2).CheckState = CheckState.Checked))
				EventExportOk(316) = CBool((.chkEventGroup(3).CheckState = CheckState.Checked))
				EventExportOk(315) = CBool((.chkEventGroup(4).CheckState = CheckState.Checked))
				
			End With 'My.Forms.evtconfigF
			
			For ii = 0 To 299
				Select Case EVTEXPORT1.xLogNr(ii)
					Case 0
						EventExportOk(ii) = EventExportOk(EV319)
					Case 1
						EventExportOk(ii) = EventExportOk(318)
					Case 2
						EventExportOk(ii) = EventExportOk(317)
					Case 3
						EventExportOk(ii) = EventExportOk(316)
					Case 4
						EventExportOk(ii) = EventExportOk(315)
				End Select
			Next ii
			
			' The stored value is read back, so erLogOk, EvtFilterString and EvtFilterAllActive
			' follow the new switches.
			If Write_EventFilterData() Then
				Call Get_EventFilterData()
			End If
			
UseFilterData: 
			Call Get_MaxDeleteDate()
			
		End If
		
Exit_cmdConfig_Click: 
		My.Forms.evtconfigF.Dispose()
		
Reset_MousePointer: 
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Lets the user browse for an existing target file; the chosen path replaces the text box only
	''' when a file was picked.
	''' </summary>
	Private Sub cmdEvtDb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEvtDb.Click
		Dim sFileName As String
		
		MousePointer = 11 'hourglass
		sFileName = EvtDbSearch()
		MousePointer = 0
		
		If sFileName <> "" Then txtEvtDb.Text = sFileName
		Call EVTEXPORT1.xSetFocus(txtEvtDb)
		Call EVTEXPORT1.SetSelText(txtEvtDb)
	End Sub
	
	''' <summary>
	''' Creates a new target file from the template through EvtDbNew and puts its path into the text
	''' box.
	''' </summary>
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		Dim sFileName As String
		
		MousePointer = 11 'hourglass
		sFileName = EvtDbNew()
		MousePointer = 0
		
		If sFileName <> "" Then txtEvtDb.Text = sFileName
		Call EVTEXPORT1.xSetFocus(txtEvtDb)
		Call EVTEXPORT1.SetSelText(txtEvtDb)
	End Sub
	
	''' <summary>
	''' Runs one complete export: connect and prepare the target, count source rows up to the
	''' cutoff, ask for confirmation unless in automatic mode, then export and delete in batches.
	''' Afterwards it deletes old Ereignis_Infos rows and journals the new oldest date. All exits
	''' end at Exit_cmdOk_Click, which disconnects the target, rolls back an open target-side
	''' switch, and shows and logs the totals.
	''' </summary>
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		Dim rc, x_2undone, DataUndone, lastFetch, x_DelLfd, xActEvtCon, SysDatumChanged As Boolean
		Dim DataTruncated, DataTruncated2, DataTruncated3 As Boolean
		Dim rB, s1, s2, s3, msg, evtname, DbFile, sqlstr, xtable, xfield, xwhere, xorder As String
		Dim x_LfdList, DevName As String
		Dim epath As String = ""
		Dim OldLfdnr As String = ""
		Dim PrevDatum As String = ""
		Dim x_OffsetDatum As String = ""
		Dim EndSysDatum, EndDatum, xSysDate, xSysTime, StLfdnr As Integer
		Dim icnt, xcount, xunit, idx, ErsInfoCnt, xannpbar, StmtRet, doneStL2, doneStL3 As Integer
		Dim xactcnt, xProcCnt, pbVal, i_Abl, xtime, fLs, scnt, FileNr, DevNr, xUpdCnt As Integer
		Dim ErsCnt, DupErsCnt As Integer
		Dim ParamAr() As String
		
		If MousePointer <> 0 Then Exit Sub
		
		' MSSQL targets are always reached over ODBC through an ODBC-DSN taken from the text box.
		' Every other engine needs an existing file, and its directory is saved under "C5" when
		' the path was editable.
		If DATABASE.USE_MSSQL Then
			ConnectEVT5_ODBC = True
		Else
			rB = Trim(txtEvtDb.Text)
			If rB = "" Then
				Call EnableFileControls(True)
				Beep()
				Call EVTEXPORT1.xSetFocus(txtEvtDb)
				Exit Sub
			End If
			If Not EVTEXPORT1.FileExists(rB, True) Then
				Call EnableFileControls(True)
				Call EVTEXPORT1.xSetFocus(txtEvtDb)
				Exit Sub
			End If
			txtEvtDb.Text = rB
			If txtEvtDb.Enabled Then
				
				EvtDbPath = EVTEXPORT1.Extract_Pathname(rB)
				Call EVTEXPORT1.AddBS(EvtDbPath)
				
				MousePointer = 11
				If Not EVTEXPORT1.Write_VarConfig("C5", EVTEXPORT1.AddHk(EvtDbPath), True) Then
					MousePointer = 0
					Exit Sub
				End If
				
			End If
		End If
		
		' Busy state from here on: cmdEsc_Click and FormClosing now request cancellation instead
		' of closing.
		MousePointer = 13 'hourglass and pointer
		
		LogStartInfoDone = True
		Call WriteLogFile(StringS("-", 76), False)
		Call WriteLogFileX(lblInfo.Text)
		
		lblInfo.Text = ""
		lblStatus.Text = ""
		lblCount.Text = ""
		lblStatus.Visible = True
		
		pb.Value = 0
		CancelRequest = False
		
		Call EnableFileControls(False)
		cmdConfig.Enabled = False
		cmdOk.Enabled = False
		cmdEsc.Text = EVTEXPORT1.lg(15) 'Abbrechen
		
		Call EVTEXPORT1.pause(MAX_PBAR)
		
		DbFile = txtEvtDb.Text
		s1 = USINGX.using2S(EVTEXPORT1.lg(16), EVT5X_DBN, DbFile)
		Call WriteLogFile(s1, True)
		
		lblInfo.Refresh()
		s1 = USINGX.using1S(EVTEXPORT1.lg(17), EVT5X_DBN)
		lblInfo.Text = s1
		Call WriteLogFile(s1, True)
		Call EVTEXPORT1.pause(MAX_PBAR)
		
		s1 = ""
		s2 = ""
		Call DATABASE.Get_QuadalinLogin(s1, s2, USE_FBSQLEVT)
		
		If USE_FBSQLEVT Then 'FBSQLEVT
			' The connect path is chosen here: a Firebird target through DATABASE; an ODBC
			' connection when MSSQL is used, or when the ODBC engine version is 10 or higher and
			' the file is not a version-5 database; otherwise sqlany with the quoted "name:file"
			' string.
			rc = DATABASE.EvtConnectAsQuadalin(DbFile, EVT5X_DBN, EVT5X_CON)
		Else
			If DATABASE.USE_MSSQL Then
				'
			ElseIf DATABASE.USE_ODBC Then 
				If EVTEXPORT1.SQLANY1X >= 10 Then
					ConnectEVT5_ODBC = Not DATABASE.IsVersion5DB(DbFile)
				End If
			End If
			
			If ConnectEVT5_ODBC Then
				rc = DATABASE.EvtConnectAsQuadalin(DbFile, EVT5X_DBN, EVT5X_CON)
			Else
				evtname = EVTEXPORT1.AddChr34(EVT5X_DBN & ":" & DbFile)
				rc = ConnectDatabase(evtname, EVT5X_CON, s1, s2, 0, DataTruncated)
			End If
		End If
		
		' On a failed connect, the source becomes current again, and the file controls are
		' reopened except under MSSQL.
		If Not rc Then
			Call SetDbConnection("Els4ExportCon")
			If DATABASE.USE_MSSQL Then GoTo Exit_cmdOk_Click
			Call EnableFileControls(True)
			Call EVTEXPORT1.xSetFocus(txtEvtDb)
			GoTo Exit_cmdOk_Click
		End If
		
		' From here on the exit code must disconnect the target; xActEvtCon is cleared once the
		' target is closed elsewhere.
		xActEvtCon = True
		ActiveDbConnection = EVT5X_CON
		
		' Target preparation must precede the export: it checks the installation number, loads the
		' event count, reads the LfdNr and date range, and copies missing event numbers.
		If Not EvtHandleEvtConfig() Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		If Not EvtGetMinMaxLfdnr() Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		If Not EvtGetMinMaxSysDate() Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		If Not EvtGetEventDesc() Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		
		If Not SetDbConnection("Els4ExportCon") Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		
		If DATABASE.USE_FBSQL Then
			'
		Else
			' Removes any row limit, so the counting pass sees every row; Firebird has no such
			' statement.
			sqlstr = "set rowcount 0"
			If Not DATABASE.SQL_ExecSqlStatement(sqlstr, 0, DataTruncated, False) Then
				DataUndone = True
				GoTo Exit_cmdOk_Click
			End If
		End If
		
		' The cutoff is split into a date value and a time value, compared separately against each
		' row.
		EndSysDatum = EVTEXPORT1.DateDbToInt32(Mid(MaxDeleteDate, 1, 10))
		EndDatum = EVTEXPORT1.TimeToInt32(Mid(MaxDeleteDate, 12, 8))
		
		rB = EVTEXPORT1.DateDbToGr(Mid(MaxDeleteDate, 1, 10))
		s1 = USINGX.using1S(EVTEXPORT1.lg(18), rB)
		lblInfo.Text = s1
		Call WriteLogFile(s1, True)
		lblInfo.Refresh()
		
		xtable = "quadalin.Ereignisse"
		If DATABASE.USE_FBSQL Then
			xtable = DATABASE.Remove_QuadaLin(xtable)
		End If
		xfield = "SystemDatum,LfdNr,EreignisLogNr"
		xwhere = ""
		xorder = "order by LfdNr"
		
		' Counting pass: reads only SystemDatum, LfdNr and EreignisLogNr of the source's
		' Ereignisse in LfdNr order.
		sqlstr = "prepare S2 from select " & xfield
		sqlstr = sqlstr & " from " & xtable
		sqlstr = sqlstr & " " & xorder
		If Not DATABASE.SendWsqlExec(sqlstr, StmtRet, 2, DataTruncated, "") Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		If Not DATABASE.SendWsqlExec("DECLARE C2 CURSOR FOR S2", StmtRet, 0, DataTruncated, "") Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		If Not DATABASE.SendWsqlExec("OPEN C2", StmtRet, 0, DataTruncated, sqlstr) Then
			DataUndone = True
			GoTo Exit_cmdOk_Click
		End If
		
		' On ODBC, each counted LfdNr goes into the scratch file, which later supplies the "LfdNr
		' in (...)" lists for the batches. The error handler set here stays active for the rest of
		' the procedure until Exit_cmdOk_Click.
		If DATABASE.USE_ODBC Then
			On Error GoTo Exit_OpenFile1
			FileNr = FreeFile()
			epath = EVTEXPORT1.AppDir & EVT_LFDNR_DAT
			FileOpen(FileNr, epath, OpenMode.Random, OpenAccess.Write, OpenShare.LockReadWrite, 4)
		End If
		
		icnt = 0
		xcount = 3
		ReDim ParamAr(xcount)
		
		Do 
			If CancelRequest Then Exit Do
			
			icnt = icnt + 1
			If (icnt Mod 500) = 0 Then
				lblStatus.Text = CStr(icnt)
				lblStatus.Refresh()
				Call System.Windows.Forms.Application.DoEvents()
			End If
			
			' A failed fetch with DataTruncated set is treated as the normal end of data; without
			' it, the run is marked as failed.
			If Not DATABASE.FetchSqlDb(256, xcount, ParamAr, 2, StmtRet, 100, DataTruncated) Then
				icnt = icnt - 1
				DataUndone = Not DataTruncated
				Exit Do
			End If
			
			xSysDate = EVTEXPORT1.DateDbToInt32(Mid(ParamAr(1), 1, 10))
			
			' The pass stops at the first row, in LfdNr order, whose date is after the cutoff
			' date, or on the cutoff date with a later time; that row is not counted.
			If xSysDate = EndSysDatum Then
				xSysTime = EVTEXPORT1.TimeToInt32(Mid(ParamAr(1), 12, 8))
				If xSysTime > EndDatum Then
					icnt = icnt - 1
					Exit Do
				End If
			ElseIf xSysDate > EndSysDatum Then 
				icnt = icnt - 1
				Exit Do
			End If
			
			fLs = EVTEXPORT1.valI(ParamAr(3)) + 1
			' scnt counts only rows of enabled groups, which are the rows that will really be
			' written to the target.
			If erLogOk(fLs) Then
				scnt = scnt + 1
				If Not DATABASE.USE_MSSQL Then
					' When the target would pass MaxEvtEvents, the cutoff is moved back to the end
					' (23:59:59) of the day of the row that passes the limit. For example, with
					' 499,990 events stored and a limit of 500,000, the 11th selected row decides.
					' Rows already counted are not removed, and x_2undone adds a note to the
					' messages.
					If EvtEreigCnt + scnt > EVTEXPORT1.MaxEvtEvents Then
						If xSysDate < EndSysDatum Then
							EndSysDatum = xSysDate
							EndDatum = 235959
						End If
						x_2undone = True
					End If
				End If
			End If
			
			If DATABASE.USE_ODBC Then
				xannpbar = EVTEXPORT1.valI(ParamAr(2))
				FilePut(FileNr, xannpbar)
			End If
			
			' StLfdnr holds the date of the first row, which is the start of the displayed range.
			If icnt = 1 Then StLfdnr = xSysDate
		Loop 
		
		If DATABASE.USE_ODBC Then
			' A 0 record ends the list, so the batch loop stops reading numbers there.
			xannpbar = 0
			FilePut(FileNr, xannpbar)
			
			' The file is reopened for reading, so FileGet starts again at the first record.
			FileClose(FileNr)
			FileNr = 0
			FileNr = FreeFile()
			FileOpen(FileNr, epath, OpenMode.Random, OpenAccess.Read, OpenShare.LockReadWrite, 4)
		End If
		
		rc = DATABASE.SendWsqlExec("CLOSE C2", doneStL2, 0, DataTruncated2, "")
		rc = DATABASE.SendWsqlExec("DROP STATEMENT S2", doneStL3, 0, DataTruncated3, "")
		If DataUndone Then GoTo Exit_cmdOk_Click
		If doneStL2 <> 0 Then GoTo Exit_cmdOk_Click
		If doneStL3 <> 0 Then GoTo Exit_cmdOk_Click
		
		' Cancel or an empty range ends the run here, before anything is exported or deleted.
		If CancelRequest Then
			lblInfo.Text = EVTEXPORT1.lg(19)
			Call EVTEXPORT1.pause(500)
			GoTo Exit_cmdOk_Click
			
		ElseIf icnt = 0 Then 
			rB = USINGX.using1S(EVTEXPORT1.lg(20), EVTEXPORT1.DateInt32ToGr(EndSysDatum))
			Call EVTEXPORT1.MsgBox1(rB, MsgBoxStyle.Information, "")
			GoTo Exit_cmdOk_Click
		End If
		
		lblStatus.Text = ""
		lblCount.Text = CStr(icnt)
		
		rB = EVTEXPORT1.DateInt32ToGr(StLfdnr) & " - " & EVTEXPORT1.DateInt32ToGr(EndSysDatum)
		
		' Shows "selected/total" when the filter skips some rows, for example "800/1000".
		If scnt = icnt Then
			s3 = CStr(icnt)
		Else
			s3 = CStr(scnt) & "/" & CStr(icnt)
		End If
		
		If Not EVTEXPORT1.DO_AUTOMODE Then
			
			msg = USINGX.using1S(EVTEXPORT1.lg(21), rB) & vbNewLine
			msg = msg & USINGX.using1S(EVTEXPORT1.lg(22), s3)
			If x_2undone Then msg = msg & vbNewLine & vbNewLine & "(" & EVTEXPORT1.lg(87) & ")"
			If EVTEXPORT1.MsgBox1(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then GoTo Exit_cmdOk_Click
			
		End If
		
		s1 = USINGX.using2S(EVTEXPORT1.lg(23), s3, rB)
		If x_2undone Then s1 = s1 & vbNewLine & "(" & EVTEXPORT1.lg(87) & ")"
		lblInfo.Text = s1
		Call WriteLogFile(s1, True)
		Call EVTEXPORT1.pause(MAX_PBAR)
		
		If DATABASE.USE_FBSQL Then
			'
		Else
			' Limits each batch select to EVENTS_BY_LOOP rows; Firebird gets "first #" in the
			' select instead.
			sqlstr = "set rowcount " & EVENTS_BY_LOOP
			If Not DATABASE.SQL_ExecSqlStatement(sqlstr, 0, DataTruncated, False) Then
				DataUndone = True
				GoTo Exit_cmdOk_Click
			End If
		End If
		
		Do 
			
			xtable = "quadalin.VEreignisse"
			If DATABASE.USE_FBSQL Then
				xtable = DATABASE.Remove_QuadaLin(xtable)
			End If
			xfield = "*"
			xorder = "order by LfdNr"
			If DATABASE.USE_FBSQL Then
				sqlstr = USINGX.using2S("prepare S2 from select first # #", CStr(EVENTS_BY_LOOP), xfield)
			Else
				sqlstr = "prepare S2 from select " & xfield
			End If
			
			sqlstr = sqlstr & " from " & xtable
			
			' On ODBC, the next up to 50 numbers are read from the scratch file. If it holds 101,
			' 102 and then 0, the clause becomes "where LfdNr in (101,102,0)". Reading continues
			' from the file position the previous batch reached.
			If DATABASE.USE_ODBC Then
				idx = 1
				Do 
					FileGet(FileNr, xannpbar)
					If idx = 1 Then
						xwhere = "where LfdNr in (" & xannpbar
					Else
						xwhere = xwhere & "," & xannpbar
					End If
					If xannpbar = 0 Then
						Exit Do
					End If
					idx = idx + 1
				Loop Until idx > EVENTS_BY_LOOP
				xwhere = xwhere & ")"
				sqlstr = sqlstr & " " & xwhere
			End If
			
			sqlstr = sqlstr & " " & xorder
			
			If Not DATABASE.SendWsqlExec(sqlstr, StmtRet, 2, DataTruncated, "") Then
				DataUndone = True
				GoTo Exit_cmdOk_Click
			End If
			If Not DATABASE.SendWsqlExec("DECLARE C2 CURSOR FOR S2", StmtRet, 0, DataTruncated, "") Then
				DataUndone = True
				GoTo Exit_cmdOk_Click
			End If
			If Not DATABASE.SendWsqlExec("OPEN C2", StmtRet, 0, DataTruncated, sqlstr) Then
				DataUndone = True
				GoTo Exit_cmdOk_Click
			End If
			
			xunit = 0
			x_DelLfd = False
			x_LfdList = ""
			xcount = 18
			ReDim ParamAr(xcount)
			
			Do 
				
				Call System.Windows.Forms.Application.DoEvents()
				xunit = xunit + 1
				' A 51st pass means the batch was full; x_DelLfd asks for another batch once this
				' one is deleted.
				If (xunit > EVENTS_BY_LOOP) Then
					x_DelLfd = True
					xunit = xunit - 1
					Exit Do
				End If
				
				' lastFetch marks a normal end of data or the cutoff, which also ends the outer
				' loop after this batch.
				If Not DATABASE.FetchSqlDb(256, xcount, ParamAr, 2, StmtRet, 100, DataTruncated) Then
					xunit = xunit - 1
					DataUndone = Not DataTruncated
					lastFetch = DataTruncated
					Exit Do
				End If
				
				xSysDate = EVTEXPORT1.DateDbToInt32(Mid(ParamAr(2), 1, 10))
				
				If xSysDate = EndSysDatum Then
					xSysTime = EVTEXPORT1.TimeToInt32(Mid(ParamAr(2), 12, 8))
					If xSysTime > EndDatum Then
						xunit = xunit - 1
						lastFetch = True
						Exit Do
					End If
				ElseIf xSysDate > EndSysDatum Then 
					xunit = xunit - 1
					lastFetch = True
					Exit Do
				End If
				
				' Every fetched LfdNr joins the delete list, including rows of disabled groups and
				' skipped type-42 rows, so those are removed from the source without being
				' exported.
				LfdNr = ParamAr(1)
				If xunit = 1 Then
					x_LfdList = LfdNr
				Else
					x_LfdList = x_LfdList & "," & LfdNr
				End If
				
				SystemDatum = ParamAr(2)
				fLs = EVTEXPORT1.valI(ParamAr(5)) + 1
				
				If erLogOk(fLs) Then
					EreignisDatum = ParamAr(3)
					EreignisNr = ParamAr(4)
					EreignisLogNr = ParamAr(5)
					DeviceNr = EVTEXPORT1.valI(ParamAr(6))
					DeviceTyp = ParamAr(7)
					DeviceSerienNr = ParamAr(8)
					LeserNr = ParamAr(9)
					DeviceDesc = ParamAr(10)
					StammNr = EVTEXPORT1.valI(ParamAr(11))
					TransponderTyp = ParamAr(12)
					TransponderSNr = ParamAr(13)
					KartenNr = ParamAr(14)
					EreignisInfoNr = ParamAr(15)
					EreignisInfo = ParamAr(16)
					ZE_Buchung = ParamAr(17)
					MandantNr = ParamAr(18)
					
					' For device type "42", the real type comes from Device_OtherData at reader
					' index 300. Without one, the whole event is left out of the target and
					' counted in xUpdCnt.
					If DeviceTyp = "42" Then
						DevNr = EVTEXPORT1.valI(DeviceNr)
						DevName = ""
						If Not Get_DeviceOtherData(DevNr, 300, "DeviceTyp", DevName, "") Then
							DataUndone = True
							Exit Do
						End If
						If DevName = "" Then
							xUpdCnt = xUpdCnt + 1
							GoTo Skip_EvtHandleDevices
						End If
						DeviceTyp = DevName
					End If
					
					' The four handlers write to the target in the order devices, infos,
					' info-device links, events, because each depends on the ones before; after
					' that the source becomes current again for the next fetch.
					If Not SetDbConnection(EVT5X_CON) Then
						DataUndone = True
						Exit Do
					End If
					
					If Not EvtHandleDevices() Then
						DataUndone = True
						Exit Do
					End If
					If Not EvtHandleEreignisInfos() Then
						DataUndone = True
						Exit Do
					End If
					If Not EvtHandleEreignisInfoDevices() Then
						DataUndone = True
						Exit Do
					End If
					If Not EvtHandleEreignisse(ErsCnt, DupErsCnt) Then
						DataUndone = True
						Exit Do
					End If
					
					If Not SetDbConnection("Els4ExportCon") Then
						Erase ParamAr
						DataUndone = True
						GoTo Exit_cmdOk_Click
					End If
					
				End If
Skip_EvtHandleDevices: 
				
			Loop 
			
			Erase ParamAr
			xactcnt = xactcnt + xunit
			' Progress is scaled to 0 to 200: with 1000 counted rows and 250 processed, the bar
			' shows 50 and the title shows 25%.
			i_Abl = (xactcnt * MAX_PBAR) \ icnt
			If i_Abl <> pbVal Then
				pbVal = i_Abl
				If pbVal <= MAX_PBAR Then
					pb.Value = pbVal
				End If
			End If
			
			i_Abl = i_Abl \ 2
			Me.Text = USINGX.using2S("[#%] #", CStr(i_Abl), Me.Tag.ToString)
			
			' SystemDatum of the last fetched row decides whether this batch crossed into a new
			' day compared with the previous batch; PrevDatum keeps the previous day.
			s1 = Mid(SystemDatum, 1, 10)
			If OldLfdnr = "" Then OldLfdnr = s1
			
			SysDatumChanged = Not (s1 = OldLfdnr)
			If SysDatumChanged Then
				PrevDatum = OldLfdnr
				OldLfdnr = s1
			End If
			
			lblStatus.Text = CStr(xactcnt) & Space(16) & EVTEXPORT1.DateDbToGr(s1)
			lblStatus.Refresh()
			
			If CancelRequest Then
				lblInfo.Text = EVTEXPORT1.lg(19)
				Call EVTEXPORT1.pause(500)
				' On cancel, no further batch is started, but this batch is still committed and
				' deleted below.
				x_DelLfd = False
			End If
			
			If ActiveDbConnection = EVT5X_CON Then
				If Not SetDbConnection("Els4ExportCon") Then
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
			End If
			
			rc = DATABASE.SendWsqlExec("CLOSE C2", doneStL2, 0, DataTruncated2, "")
			rc = DATABASE.SendWsqlExec("DROP STATEMENT S2", doneStL3, 0, DataTruncated3, "")
			
			If DataUndone Then GoTo Exit_cmdOk_Click
			If doneStL2 <> 0 Then GoTo Exit_cmdOk_Click
			If doneStL3 <> 0 Then GoTo Exit_cmdOk_Click
			
			' An empty batch deletes nothing; at the end of data it still records the cutoff as
			' the new offset date, otherwise the run ends.
			If x_LfdList = "" Then
				If lastFetch Then
					x_OffsetDatum = EVTEXPORT1.DateInt32ToDb(EndSysDatum) & " " & EVTEXPORT1.TimeInt32ToDb(EndDatum)
				Else
					GoTo Exit_cmdOk_Click
				End If
				
			Else
				
				' The target is committed before the source rows are deleted. If the source delete
				' then fails, the rows exist in both databases, and a later run detects them as
				' duplicates in EvtHandleEreignisse.
				If Not SetDbConnection(EVT5X_CON) Then
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
				If Not CommitCommand() Then
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
				If Not SetDbConnection("Els4ExportCon") Then
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
				If Not DATABASE.Lock_EventTables() Then 'XLOCK
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
				
				sqlstr = USINGX.using2S("delete from # where LfdNr in (#)", "quadalin.Ereignisse", x_LfdList)
				If Not DATABASE.SQL_ExecDeleteStatement("", "", "", sqlstr, 0, DataTruncated, "", -1, False) Then
					DATABASE.Rollback()
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
				
				' The offset date, which later limits the Ereignis_Infos cleanup, advances only at
				' day changes or at the end. At the end it is the cutoff; on cancel, the start of
				' the previous day; otherwise, the start of the current day.
				If SysDatumChanged Or (Not x_DelLfd) Then
					If lastFetch Then
						x_OffsetDatum = EVTEXPORT1.DateInt32ToDb(EndSysDatum) & " " & EVTEXPORT1.TimeInt32ToDb(EndDatum)
					ElseIf CancelRequest Then 
						If PrevDatum = "" Then
							x_OffsetDatum = ""
						Else
							x_OffsetDatum = PrevDatum & " 00:00:00"
						End If
					Else
						x_OffsetDatum = s1 & " 00:00:00"
					End If
				End If
				
				If Not DATABASE.Commit() Then
					DATABASE.Rollback()
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
				
			End If
			
			xProcCnt = xProcCnt + xunit
			xtime = EvtEreigCnt + ErsCnt
			
			' Checks the rotation only when a day is complete or the data is exhausted, so one
			' day's events are not split across two target files.
			If Not (CancelRequest Or DataUndone Or DATABASE.USE_MSSQL) Then
				If SysDatumChanged Or lastFetch Then
					If xtime >= EVTEXPORT1.MaxEvtEvents Then
						
						s1 = USINGX.using1I(EVTEXPORT1.lg(24), EVTEXPORT1.MaxEvtEvents)
						lblInfo.Text = s1
						Call WriteLogFile(s1, True)
						Call EVTEXPORT1.pause(400)
						
						s1 = USINGX.using1S(EVTEXPORT1.lg(25), EVT5X_DBN)
						lblInfo.Text = s1
						Call WriteLogFile(s1, True)
						Call EVTEXPORT1.pause(400)
						
						If ActiveDbConnection = "Els4ExportCon" Then
							rc = SetDbConnection(EVT5X_CON)
						End If
						' Rotation: disconnect and stop the target, rename the file to
						' "<EvtMinSysDate>-" plus EVT5_DB in the same directory (using the first
						' counted date when the target was empty), and copy a fresh template into
						' the original name. Clearing x_DelLfd ends the run, and the remaining
						' events wait for the next run.
						rc = DisconnectDatabase(EVT5X_CON)
						Call Stop_EVT5DB(EVT5X_DBN)
						xActEvtCon = False
						
						If Not rc Then Exit Do
						
						If EvtMinSysDate = 0 Then EvtMinSysDate = StLfdnr
						evtname = EvtDbPath & EvtMinSysDate & "-" & EVTEXPORT1.EVT5_DB
						
						s1 = USINGX.using2S(EVTEXPORT1.lg(26), EVTEXPORT1.AddChr34(DbFile), EVTEXPORT1.AddChr34(evtname))
						lblInfo.Text = s1
						Call WriteLogFile(s1, True)
						Call EVTEXPORT1.pause(800)
						
						If Not EVTEXPORT1.RenameFile(DbFile, evtname) Then Exit Do
						
						s1 = USINGX.using1S(EVTEXPORT1.lg(27), EVTEXPORT1.AddChr34(DbFile))
						lblInfo.Text = s1
						Call WriteLogFile(s1, True)
						Call EVTEXPORT1.pause(800)
						
						evtname = EVTEXPORT1.AppDir & EVTEXPORT1.EVT5_DB0
						If Not EVTEXPORT1.CopyFile(evtname, DbFile) Then Exit Do
						x_DelLfd = False
						
					End If
				End If
			End If
			
			If x_DelLfd Then
				x_DelLfd = False
			Else
				Exit Do
			End If
			
		Loop 
		
		If ActiveDbConnection = EVT5X_CON Then
			If Not SetDbConnection("Els4ExportCon") Then
				DataUndone = True
				GoTo Exit_cmdOk_Click
			End If
		End If
		
		' A 19-character offset ("yyyy-mm-dd hh:mm:ss") enables the cleanup. Ereignis_Infos rows
		' older than it, except number 0, are deleted, the oldest remaining date is journaled, and
		' "D1" is set with the online command "ED"; the result is then committed or rolled back.
		If Len(x_OffsetDatum) = 19 Then
			
			s1 = EVTEXPORT1.lg(28) & " ..."
			lblInfo.Text = s1
			Call WriteLogFile(s1, True)
			
			Call EVTEXPORT1.pause(400)
			
			If DATABASE.USE_FBSQL Then
				'
			Else
				sqlstr = "set rowcount 0"
				If Not DATABASE.SQL_ExecSqlStatement(sqlstr, 0, DataTruncated, False) Then
					DataUndone = True
					GoTo Exit_cmdOk_Click
				End If
			End If
			
			If Not DATABASE.Lock_EventTables() Then 'XLOCK
				DataUndone = True
			Else
				xtable = "quadalin.Ereignis_Infos"
				xfield = "count(EreignisInfoNr)"
				xwhere = USINGX.using1S("where EreignisDatum < #", DATABASE.Convert_DateTime(x_OffsetDatum))
				xwhere = xwhere & " and not (EreignisInfoNr = 0)"
				' DataUndone doubles as the failure flag of this count.
				ErsInfoCnt = EVTEXPORT1.Get_Result(xtable, xfield, xwhere, DataUndone)
				
				If ErsInfoCnt <> 0 Then
					If Not DeleteEreignisInfos(xtable, xwhere, ErsInfoCnt) Then DataUndone = True
				End If
				
				s1 = Mid(x_OffsetDatum, 1, 10)
				rB = USINGX.using1S(EVTEXPORT1.lg(29), EVTEXPORT1.DateDbToGr(s1))
				If Not DATABASE.Write_Journal(JR_D, EVTEXPORT1.lg(30), rB, EVTEXPORT1.bediener, 0, False) Then DataUndone = True
				
				'VAR CONFIG JSYSDATE STANDARD = {D to display date immediately}
				If EVTEXPORT1.Write_VarConfig("D1", EVTEXPORT1.AddHk(s1), False) Then
					Call EVTEXPORT1.Send_OnlineCmd("ED", False)
				Else
					DataUndone = True
				End If
				
				If Not DATABASE.Commit() Then
					DATABASE.Rollback()
					DataUndone = True
				End If
			End If
			
		End If
Exit_cmdOk_Click: 
		
		If DATABASE.USE_ODBC Then On Error GoTo 0
		
		' A target that is still connected, because the run ended early or normally without
		' rotation, is disconnected and its server stopped.
		If xActEvtCon Then
			s1 = USINGX.using1S(EVTEXPORT1.lg(25), EVT5X_DBN)
			lblInfo.Text = s1
			Call WriteLogFile(s1, True)
			Call EVTEXPORT1.pause(400)
			If ActiveDbConnection = "Els4ExportCon" Then rc = SetDbConnection(EVT5X_CON)
			rc = DisconnectDatabase(EVT5X_CON)
			Call Stop_EVT5DB(EVT5X_DBN)
		End If
		
		' If the target is still current, the code switches back to the source and rolls back
		' there.
		If ActiveDbConnection = EVT5X_CON Then
			If SetDbConnection("Els4ExportCon") Then DATABASE.Rollback()
		End If
		
		' A failed or cancelled automatic run restores the window and leaves automatic mode, so
		' Timer1_Tick keeps the form open for the user.
		If DO_AUTOMODE And (CancelRequest Or DataUndone) Then
			DO_AUTOMODE = False
			Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		End If
		
		rB = VB6.Format(Now, "dd.MM.yyyy HH:mm")
		s3 = USINGX.using1S(EVTEXPORT1.lg(31), rB)
		
		If DataUndone Then
			s2 = EVTEXPORT1.lg(32)
			Call WriteLogFile(s2, True)
			s3 = s3 & vbNewLine & s2
		End If
		
		If CancelRequest Then
			s2 = EVTEXPORT1.lg(19)
			Call WriteLogFile(s2, True)
			s3 = s3 & vbNewLine & s2
		End If
		
		' Reports the exported count alone when it equals the processed count; otherwise reports
		' both.
		If ErsCnt = xProcCnt Then
			rB = USINGX.using1I(EVTEXPORT1.lg(33), ErsCnt)
			Call WriteLogFile(rB, True)
			s3 = s3 & vbNewLine & rB
		Else
			rB = USINGX.using2I(EVTEXPORT1.lg(34), ErsCnt, xProcCnt)
			Call WriteLogFile(rB, True)
			s3 = s3 & vbNewLine & rB
		End If
		lblInfo.Text = s3
		
		If DupErsCnt <> 0 Then
			s2 = USINGX.using1I("INFO: DuplicateCount: #", DupErsCnt)
			Call WriteLogFile(s2, True)
		End If
		
		cmdEsc.Text = EVTEXPORT1.lg(35) 'beenden
		cmdOk.Enabled = True
		cmdConfig.Enabled = True
		
		' After a complete run, the title and the progress bar keep showing the final progress.
		If lastFetch Then GoTo Exit_cmdOk_Exit
		
		Me.Text = Me.Tag.ToString
		pb.Value = 0
		
Exit_cmdOk_Exit: 
		
		If DATABASE.USE_ODBC Then
			If FileNr <> 0 Then
				Call FileClose(FileNr)
			End If
		End If
		
		' Resets the count of skipped type-42 events, which is collected but not reported.
		If xUpdCnt > 0 Then xUpdCnt = 0
		
		MousePointer = 0
		Exit Sub
' Runtime errors while the ODBC handler is active, starting with opening the scratch file, are
' shown and then lead into the normal cleanup.
Exit_OpenFile1: 
		Call EVTEXPORT1.Display_ErrMsg(Err, Me.Name, "cmdOk_Click", "", False)
		Resume Exit_cmdOk_Click
	End Sub
	
	''' <summary>
	''' During a run this only requests cancellation and shows the wait cursor; the run ends at its
	''' next check. Otherwise it closes the form.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		If MousePointer <> 0 Then
			CancelRequest = True
			MousePointer = 11
		Else
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' Prepares the form. It creates the sqlany4 object (not under MSSQL), loads the customer name
	''' and version setting, checks that the user has DBA rights, picks the target file names for
	''' the engine, locates the target from "C5", and loads the filter, cutoff and MaxEvtEvents. Any
	''' failed step closes the form. In automatic mode it minimizes the window and starts Timer1,
	''' which runs the export.
	''' </summary>
	Private Sub evtexportF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim x_exit, ret As Boolean
		Dim rB, s1 As String
		
		If DATABASE.USE_MSSQL Then
			'
		Else
			sqlany = New sqlany4
			sqlany.FetchBufferSize = 256
		End If
		Call EVTEXPORT1.CenterForm(Me)
		
		Frame1.Text = USINGX.using2I(" V#.# ", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
		Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		
		' Most-significant-first bit masks shared by the filter packing and unpacking functions;
		' they must be set before Get_EventFilterData runs below.
		xbit(0) = 128
		xbit(1) = 64
		xbit(2) = 32
		xbit(3) = 16
		xbit(4) = 8
		xbit(5) = 4
		xbit(6) = 2
		xbit(7) = 1
		
		KUNDEN_NAME = Get_Field("quadalin.ELS_Config", "Kunden_Name", "", ret)
		If ret Then GoTo Exit_Form_Load
		
		rB = ""
		If DATABASE.USE_MSSQL Then rB = "MSSQL - "
		If DATABASE.USE_FBSQL Then rB = "FBSQL - "
		Me.Tag = EVTEXPORT1.AppTitle & " - " & rB & EVTEXPORT1.KUNDEN_NAME
		Me.Text = Me.Tag.ToString
		
		DB_I8Version = EVTEXPORT1.valI(Read_VarConfig("I8", ret))
		If ret Then GoTo Exit_Form_Load
		
		If Not EVTEXPORT1.Read_EventDesc() Then GoTo Exit_Form_Load
		If Not Check_User(EVTEXPORT1.bediener) Then GoTo Exit_Form_Load
		
		UserIsDBA = DATABASE.Get_User_DBAauth(EVTEXPORT1.bediener, ret)
		If ret Then GoTo Exit_Form_Load
		If Not UserIsDBA Then
			Call EVTEXPORT1.MsgBox1(USINGX.using1S(EVTEXPORT1.lg(36), bediener), MsgBoxStyle.Critical, "")
			GoTo Exit_Form_Load
		End If
		
		If DATABASE.USE_MSSQL Then
			s1 = lg(37) & " (ODBC-DSN) :" 'evt5.db :
			lblEvtDb.Text = s1
		Else
			lblEvtDb.Text = lg(37) & " :"
		End If
		txtEvtDb.Text = ""
		cmdEvtDb.Text = "&" & lg(38) 'Suchen
		If DATABASE.USE_FBSQL Then
			EVT5_DB = "evt5.fdb"
			EVT5_DB0 = "evt5!0.fdb"
		Else
			EVT5_DB = "evt5.db"
			EVT5_DB0 = "evt5.db0"
		End If
		cmdNew.Text = "&" & lg(39) 'new ...
		
		' Creating a new target is only possible when the template file exists in the application
		' directory.
		cmdNew.Enabled = EVTEXPORT1.FileExists(AppDir & EVT5_DB0, False)
		cmdConfig.Text = "&" & EVTEXPORT1.lg(40) & " ..."
		cmdConfig.Enabled = Not EVTEXPORT1.DO_AUTOMODE
		
		lblInfo.Text = ".........."
		lblStatus.Text = ""
		lblCount.Text = ""
		
		pb.Value = 0
		pb.Minimum = 0
		pb.Maximum = MAX_PBAR
		
		cmdOk.Text = lg(41) 'ausführen
		cmdEsc.Text = lg(35) 'beenden
		
		If DATABASE.USE_MSSQL Then
			EvtDbPath = ""
			' Under MSSQL, the target DSN text is derived from DB_START by replacing the first
			' ":els5" (ignoring case) with ":evt5".
			rB = Replace(DB_START, ":els5", ":evt5", 1, 1, CompareMethod.Text)
			txtEvtDb.Text = rB
			
			Call EnableFileControls(False)
		Else
			EvtDbPath = Read_VarConfig("C5", ret)
			If ret Then GoTo Exit_Form_Load
			
			' Without a stored directory, the user must choose a file, so automatic mode is
			' switched off.
			If EvtDbPath = "" Then
				DO_AUTOMODE = False
				USE_FBSQLEVT = DATABASE.USE_FBSQL
			Else
				AddBS(EvtDbPath)
				rB = EvtDbPath & EVT5_DB
				x_exit = EVTEXPORT1.FileExists(rB, False)
				' On a Firebird source, an existing evt5.fdb makes the target Firebird. Otherwise
				' an existing evt5.db is used with its own file names and the non-Firebird path.
				' If neither exists, the target is treated as Firebird.
				If DATABASE.USE_FBSQL Then
					If x_exit Then
						USE_FBSQLEVT = True
					Else
						s1 = EvtDbPath & "evt5.db"
						x_exit = EVTEXPORT1.FileExists(s1, False)
						If x_exit Then
							EVT5_DB = "evt5.db"
							EVT5_DB0 = "evt5.db0"
							rB = s1
						Else
							USE_FBSQLEVT = True
						End If
					End If
				End If
				txtEvtDb.Text = rB
				' The file controls are opened only when the expected file is missing.
				Call EnableFileControls(Not x_exit)
			End If
		End If
		
		If Not Get_EventFilterData() Then GoTo Exit_Form_Load
		If Not Get_MaxDeleteDate() Then GoTo Exit_Form_Load
		
		MaxEvtEvents = EVTEXPORT1.valI(Read_VarConfig("I5", ret))
		If ret Then GoTo Exit_Form_Load
		
		' A stored value of 0, or none, means a limit of 500000 events per target file.
		If MaxEvtEvents = 0 Then MaxEvtEvents = 500000
		
		If EVTEXPORT1.DO_AUTOMODE Then
			Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
			Timer1.Interval = 800
			Timer1.Enabled = True
		End If
		Exit Sub
		
Exit_Form_Load: 
		Me.Close()
	End Sub
	
	''' <summary>
	''' While a run is busy, closing is refused and turned into a cancel request. Otherwise it
	''' disconnects the source, stops its server, closes all open files on ODBC, and deletes the
	''' scratch file, ignoring any error.
	''' </summary>
	Private Sub evtexportF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim rB As String
		Dim ret As Integer
		
		If MousePointer <> 0 Then 'CLOSING
			CancelRequest = True
			MousePointer = 11
			eventArgs.Cancel = True
			Exit Sub
		End If
		
		Call DATABASE.DisconnectQuadalin()
		Call EVTEXPORT1.Stop_els5db()
		
		If DATABASE.USE_ODBC Then
			FileClose() 'all open Filenumbers
			rB = AppDir & EVT_LFDNR_DAT
			On Error Resume Next
			Kill(rB)
			ret = Err.Number
			On Error GoTo 0
		End If
		
		sqlany = Nothing
		
	End Sub
	
	Private Sub evtexportF_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		
	End Sub

	''' <summary>
	''' One-shot timer for automatic mode: it runs the export once, and closes the form after a
	''' short pause only if automatic mode is still on, since cmdOk_Click clears it after a cancel
	''' or failure.
	''' </summary>
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		Timer1.Enabled = False
		
		Call cmdOk_Click(cmdOk, New System.EventArgs())
		If DO_AUTOMODE Then
			EVTEXPORT1.pause(500)
			Me.Close()
		End If
	End Sub
End Class
