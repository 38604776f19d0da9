''' <summary>
''' A dialog that fills an RTF template with one person's master record and their device and
''' time-zone permissions, then prints the result, saves it as an RTF file, or does both. The
''' three-state chkFileRTF box picks the mode, and cmdOkX_Click drives the work. For each selected
''' record, ConvertRTF reads the template line by line and swaps $(name) and #(name) placeholders
''' using the dbField names. It loads the finished text into rtb, after which SaveRTF writes it to
''' disk and PrintRTF sends it to the printer chosen in cbPrinter. Printer, paper bin and checkbox
''' choices are read in the Load handler and written back in Unload.
''' </summary>
Friend Class printform01F
	Inherits System.Windows.Forms.Form

	' ==========================================================================================
	'		                                           ACHTUNG: FORM realisiert mit x, y als PIXEL !!!!!!!!!
	' ==========================================================================================

	' ------------------------------------------------------------------------------------------
	' MESSAGE
	' ------------------------------------------------------------------------------------------

	' ERROR-ROUTINE:
	'     Error 380 = Value not valid (in Property)
	'     Error 483 = "PrinterName" is not a valid ..... (in "PrinterName")
	' ------------------------------------------------------------------------------------------

	' ==========================================================================================
	Dim prnDoc As System.Drawing.Printing.PrintDocument
	''' <summary>
	''' The trailing space ends the RTF control word; where the code matches an existing "\par" it
	''' compares against RTrim(parRTF).
	''' </summary>
	Const tabRTF As String = "\tab "            ' RT-Format <TAB> 
	Const parRTF As String = "\par "           ' RT-Format <CR+LF> 

	''' <summary>
	''' The query reads one row per record, so only row 1 of record is filled.
	''' </summary>
	Const maxrec As Integer = 1
	''' <summary>
	''' Number of plain placeholders (dbField/txField 1 to 14), the column count of each record row,
	''' and also the character limit for reader numbers in permission lists.
	''' </summary>
	Const maxcol As Integer = 14
	''' <summary>
	''' Largest number of permission rows printed before the list is cut off with dots and a count
	''' of the rows left out.
	''' </summary>
	Const maxAuthLines As Integer = 40

	''' <summary>
	''' Label text for each $(name) placeholder, indexed 1 to 14 like dbField; index 0 is unused.
	''' </summary>
	Dim txField(14) As String
	''' <summary>
	''' Placeholder names: 1 to 14 map to query columns, and 15 to 18 name the four permission list
	''' layouts.
	''' </summary>
	Dim dbField(18) As String
	Dim record(maxrec, maxcol) As String
	''' <summary>
	''' txt2 holds the whole converted RTF for the current record; txt1 is scratch space that
	''' SaveRTF also uses.
	''' </summary>
	Dim txt1 As String, txt2 As String
	''' <summary>
	''' Set by ConvertRTF and used by SaveRTF to build the output file name, so ConvertRTF must run
	''' first.
	''' </summary>
	Dim xxNameVorname As String
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Dim FormLoaded As Boolean

	Public Overloads Sub Unload()
		' Guards against a second unload, because the Disposed handler clears FormLoaded.
		If FormLoaded = False Then Exit Sub

		' Any failure is reported in debug mode and skipped, so the rest of the settings still get
		' saved and the form still closes.
		On Error GoTo Error_Handler
		SaveSetting(AppTitle, "Settings", "printform01F_PrnDeviceName", prnDoc.PrinterSettings.PrinterName)
		' Stores the index of the checked bin option, not its RawKind tag; cbPrinter_ClickX reads
		' it back as an index.
		For idx As Short = 0 To 4
			If optPaperBin(idx).Checked = True Then
				SaveSetting(AppTitle, "Settings", "printform01F_PaperBin", CStr(idx))
				Exit For
			End If
		Next
		SaveSetting(AppTitle, "Settings", "printform01F_Orientation", CStr(chkOrientation.CheckState))
		SaveSetting(AppTitle, "Settings", "printform01F_SecondCopy", CStr(chkSecondCopy.CheckState))
		SaveSetting(AppTitle, "Settings", "printform01F_FileRTF", CStr(chkFileRTF.CheckState))

		rtb.Text = ""
		Array.Clear(record, 0, record.Length)
		Array.Clear(dbField, 0, dbField.Length)
		Array.Clear(txField, 0, txField.Length)
		txt1 = "" : txt2 = ""
		' UnloadMode is set before Close, so whatever handles the closing can tell this path apart
		' from cancel or OK.
		prnDoc = Nothing
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
		Exit Sub

Error_Handler:
		If DO_DEBUGMODE = True Then
			MsgBox1(using2S("Error: # (#) in Function printform01F:Form_Unload()", CStr(Err().Number), Err().Description),
            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
		End If
		Resume Next
	End Sub

	' ------------------------------------------------------------------------------------------
	' PROPERTY: MousePointer
	' PURPOSE : Provides the functionality to change the cursor shape
	' ------------------------------------------------------------------------------------------
	Dim FormMousePtr As Integer
	''' <summary>
	''' Maps three classic VB cursor codes to WinForms cursors. cmdOkX_Click also uses a nonzero
	''' value as a busy flag.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			Return FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0 ' Default
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 ' Hourglass
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 ' Arrow + Hourglass
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else ' all other Mouse Pointer TYPE's
					' Any other code raises error 5, which goes to the caller's On Error handler.
					Err.Raise(5) ' Error Code 5: Illegal Procedure Call
			End Select
		End Set
	End Property


	' ------------------------------------------------------------------------------------------
	' FUNCTION: set-/restore- cbPrinter
	' 		
	' ------------------------------------------------------------------------------------------
	Private Function SetCbPrinter(ByVal cbIdx As Integer) As Boolean
		' Looks up the combo entry by name among installed printers before assigning it to prnDoc,
		' and returns False when no printer has that name.
		Dim xx As String = cbPrinter.List(cbIdx)
		For idx As Integer = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
			If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(idx) = xx Then
				prnDoc.PrinterSettings.PrinterName = xx
				Return True
			End If
		Next
	End Function

	''' <summary>
	''' Builds the caption for chkFileRTF showing the target file pattern: it uses the single
	''' record's number, the number of the one selected list item, or a placeholder when several or
	''' none are selected.
	''' </summary>
	Private Function StammNrRTF() As String
		If xxStammNr > 0 Then
			StammNrRTF = ".\RTF01\" & Format2("*", CStr(xxStammNr)) & ".rtf"
		Else
			Dim xx As String
			With els5F.lv1
				If .SelectCount = 1 Then
					xx = tvlv_SplitX(.SelectedItem.Name, 2)
					StammNrRTF = ".\RTF01\" & Format2("*", xx) & ".rtf"
				Else
					StammNrRTF = ".\RTF01\* (xxxxxx).rtf"
				End If
			End With
		End If
	End Function

	' ------------------------------------------------------------------------------------------
	' FUNCTION: name & save RTF-Output
	'		
	' ------------------------------------------------------------------------------------------
	Private Function SaveRTF(ByVal StammNr As Integer) As Boolean
		' Returns True only after the file has been written; a declined overwrite or an error
		' returns False, and the caller then skips printing for that record.
		Dim msg As String, GrundFile As String
		Dim Answer As MsgBoxResult

		On Error GoTo Error_MkDir
		GrundFile = AppDir & "RTF01"
		' An existing RTF01 folder raises error 75 (57 under Mono), which is resumed past.
		MkDir(GrundFile)
		On Error GoTo 0
		' The file name comes from Format2 applied to the name set by ConvertRTF and the record
		' number.
		GrundFile = GrundFile & using1S("\#.rtf", Format2(xxNameVorname, CStr(StammNr)))
		If FileExists(GrundFile, False) = True Then
			msg = using1S(LG(963), GrundFile) & vbCrLf
			msg = msg & LG(964)
			' With several records selected, MsgBox4 gives an extra choice: result 8 sets DoAll so
			' later files are overwritten without asking, and Cancel sets DoNone so later existing
			' files are skipped without asking.
			If IsMultiSelect = True Then
				If (DoAll Or DoNone) <> True Then
					Answer = MsgBox4(msg)
					DoAll = (Answer = CType(8, MsgBoxResult))
					If DoAll <> True Then DoNone = (Answer = MsgBoxResult.Cancel)
				End If
			Else
				Answer = MsgBox1(msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "")
			End If
			' After DoNone is set, no prompt appears and Answer keeps its default, which is not
			' Yes, so every later existing file is left alone.
			If (DoAll Or Answer = MsgBoxResult.Yes) <> True Then Exit Function
		End If

		On Error GoTo Error_Handler
		Dim iRtfFile As Integer = FreeFile()
		FileOpen(iRtfFile, GrundFile, OpenMode.Output, OpenAccess.Default)
		' Only reached when chkFileRTF is Checked or Indeterminate, since the caller calls SaveRTF
		' only when CheckState is above zero.
		If chkFileRTF.CheckState = CheckState.Unchecked Then
			txt1 = rtb.Rtf                                                    ' <---save last one !!!!!!!!!!!! als Text !!!!
			Print(iRtfFile, txt1)
		Else
			Print(iRtfFile, txt2)
		End If
		FileClose(iRtfFile)
		SaveRTF = True

Error_Noise:
		Exit Function
' An error other than 75 or 57 from MkDir falls through to Error_Handler, is shown, and ends the
' function with False.
Error_MkDir:
		If Err.Number = 75 Or Err.Number = 57 Then
			Resume Next
		End If
Error_Handler:
		Dim xErrNumber = Err.Number
		Dim xErrDescription = Err.Description
		MsgBoxDbg(GrundFile & vbCrLf & using1I(LG(772), xErrNumber) & vbCrLf & xErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
		Resume Error_Noise
	End Function

	''' <summary>
	''' Escapes a string for RTF one character at a time. For example, a backslash (code 92) becomes
	''' \' followed by hex0's two-place form in lower case, while letters and digits stay as they
	''' are.
	''' </summary>
	Private Function StringToRTF(ByVal s As String) As String
		Dim sx As String = ""
		Dim iAsc As Integer
		For idx As Integer = 1 To Len(s)
			iAsc = Asc(Mid(s, idx, 1))
			' Codes below 32 and above 122 are written as \' escapes, so {, |, } and ~ are escaped
			' along with non-ASCII letters and the backslash. Other codes pass through unchanged.
			If iAsc < 32 Or iAsc > 122 Or iAsc = 92 Then
				sx = sx & "\'" & LCase(hex0(iAsc, 2))
			Else
				sx = sx & Chr(iAsc)
			End If
		Next
		StringToRTF = sx
	End Function
	' ------------------------------------------------------------------------------------------
	' FUNCTION: conversion from ASCII to RTF-format
	'		
	' ------------------------------------------------------------------------------------------
	Private Function ConvertRTF(ByVal StammTypNr As Integer, ByVal StammNr As Integer) As Boolean
		' Builds the RTF for one record into txt2 and rtb.Rtf and returns True on success. The
		' template is the session .$$$ copy in print-only mode and form01#.rtf otherwise.
		Dim RecsRead As Integer
		Dim record1(,) As String
		Dim FieldNames As String
		Dim WhereClause As String
		Dim OrderBy As String
		Dim NewFormatVorhanden As Boolean
		Dim ReadXOK As Boolean, NoMoreD As Boolean

		' auth
		Dim AuthCount As Integer
		Dim lenTABtoFirstParRTF As Boolean
		Dim firstAuth As Integer
		Dim idx As Integer, idx3 As Integer
		Dim kx As Integer, kx3 As Integer
		Dim dix As Integer
		Dim rix As Integer
		Dim xx As String, xx1 As String, xx2 As String, xx3 As String

		' xMan	(Manaul)
		Dim xxMan As Boolean

		' Column order must match dbField 1 to 14, because record(1, kx) is replaced for
		' #(dbField(kx)).
		FieldNames = "StammNr,ST_Beschreibung,TT_Beschreibung,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,Gueltig_von,Gueltig_bis,Bemerkung,now(*),date(now(*))"
		WhereClause = "where StammNr=" & StammNr
		OrderBy = ""
		ReadXOK = ReadXRowsXFields("quadalin.VStamms", FieldNames, WhereClause, OrderBy, maxcol, maxrec, record, 100, RecsRead, NoMoreD, 0, 0)
		If ReadXOK = True Then
			If RecsRead = 0 Then
				MsgBoxDbg("quadalin.VStamms." & using1I(LG(518), StammNr), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
				Exit Function
			End If
			' The date columns are cut to their first 10 characters before conversion; the two
			' now(*) columns are converted in full.
			record(1, 10) = DateDbToGr(Mid(record(1, 10), 1, 10))   ' von
			record(1, 11) = DateDbToGr(Mid(record(1, 11), 1, 10))   ' bis
			record(1, 13) = DateTimeDbToGr(record(1, 13))			' now(*)
			record(1, 14) = DateDbToGr(record(1, 14))				' date(now(*))

			' txt-field contents...
			txField(2) = StringToRTF(xFeld(StammTypNr, 4))			' gemeint is "UserDev1"
			txField(7) = StringToRTF(xFeld(StammTypNr, 1))			' gemeint is "Feld1"
			txField(8) = StringToRTF(xFeld(StammTypNr, 2))			' gemeint is "Feld2"
			txField(9) = StringToRTF(xFeld(StammTypNr, 3))			' gemeint is "Feld3"
			xxNameVorname = ValidFileName(NameVorname(record(1, 5), record(1, 6)))
			' Must be cleared per record; otherwise the next record's lines would be appended to
			' the previous document.
			txt2 = ""
			' File öffnen
			On Error GoTo REtryOpening
			Dim GrundFile As String
			If chkFileRTF.CheckState = CheckState.Unchecked Then
				' In print-only mode, cmdOkX_Click has just written the RichTextBox's RTF
				' rendering of the template to this session file.
				GrundFile = AppDir & TS_SESSION_ID & using1S("form01#.$$$", xLG_xx(xLG_PG))
			Else
				GrundFile = AppDir & using1S("form01#.rtf", xLG_xx(xLG_PG))
			End If
			Dim iAscFile As Integer = FreeFile()
			FileOpen(iAscFile, GrundFile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
			While EOF(iAscFile) = False
				xx = LineInput(iAscFile)
				' Replaces every $(name) with its label; the name is matched case-insensitively.
				idx = InStr(1, xx, "$(", CompareMethod.Text)
				If idx > 0 Then
					For kx = 1 To maxcol
						xx1 = "$(" & dbField(kx) & ")"
						txt1 = Replace(xx, xx1, txField(kx), 1, -1, CompareMethod.Text)
						xx = txt1
					Next
				End If
				' Replaces every #(name) with the escaped value from the record row.
				idx = InStr(1, xx, "#(", CompareMethod.Text)
				If idx > 0 Then
					For kx = 1 To maxcol
						xx1 = "#(" & dbField(kx) & ")"
						xx2 = StringToRTF(record(1, kx))
						txt1 = Replace(xx, xx1, xx2, 1, -1, CompareMethod.Text)
						xx = txt1
					Next
					' Once a permission list has been expanded, later template lines skip the list
					' scan, so only the first line holding a list placeholder gets rows.
					If NewFormatVorhanden = False Then
						For kx = maxcol + 1 To 18
							xx1 = "#(" & dbField(kx) & ")"
							idx = InStr(1, xx, xx1, CompareMethod.Text)
							If idx > 0 Then
								rix = InStr(1, xx, "\tab", CompareMethod.Text)
								' When a \tab comes before the placeholder, each continuation row
								' also starts with \tab, so it lines up under the first row.
								lenTABtoFirstParRTF = (rix > 0) And (rix < idx)
								' Gives the list layout 1 to 4 for BERECHTIGUNGEN_LISTE_1 to _4.
								dix = kx - (maxcol)
								'===================== EIGENTLICHER BERECHTIGUNGS-TEXT ===================================================
								FieldNames = "DeviceNr,LeserNr,Device_Beschreibung,ZeitzonenNr,ZZonen_Beschreibung"
								firstAuth = 5 : OrderBy = "order by DeviceTyp,Device_Beschreibung,LeserNr,DeviceNr"
								AuthCount = Get_Count("quadalin.Device_Rechte", WhereClause, maxrec, ReadXOK)
								If ReadXOK = True Then FileClose(iAscFile) : Exit Function
								' Sized from the count, with columns 1 to 5 matching FieldNames:
								' DeviceNr, LeserNr, Device_Beschreibung, ZeitzonenNr,
								' ZZonen_Beschreibung.
								ReDim record1(AuthCount, firstAuth)
								ReadXOK = ReadXRowsXFields("quadalin.VDevice_Rechte", FieldNames, WhereClause, OrderBy, firstAuth, AuthCount, record1, _
									100, RecsRead, NoMoreD, 0, 0)
								If ReadXOK <> True Then record1 = Nothing : FileClose(iAscFile) : Exit Function
								If RecsRead = 0 Then
									txt1 = Replace(xx, xx1, "..........", 1, 1, CompareMethod.Text)
								End If
								' When saving to file only, kx3 makes maxAuthLines + kx3 equal
								' RecsRead, so every row is written and the overflow block below
								' never runs.
								If chkFileRTF.CheckState = CheckState.Checked Then
									kx3 = RecsRead - maxAuthLines
								Else
									kx3 = 0
									' When printing, a small overflow is printed in full instead
									' of cut off. For example, 43 rows gives kx3 = 3 and all 43
									' are printed, while 50 rows gives kx3 = 10, which is reset to
									' 0, so 40 rows are printed followed by the cut-off note for
									' 10 more.
									If RecsRead > maxAuthLines Then
										kx3 = RecsRead - maxAuthLines
										If kx3 > 5 Then kx3 = 0
									End If
								End If
								For idx3 = 1 To MinI(RecsRead, maxAuthLines + kx3)
									' Each field is shortened to a fixed width before escaping:
									' reader 14, description 41, zone description 35.
									record1(idx3, 2) = StringMaxChars(record1(idx3, 2), maxcol)
									record1(idx3, 3) = StringMaxChars(record1(idx3, 3), 41)
									record1(idx3, 5) = StringMaxChars(record1(idx3, 5), 35)
									xx2 = StringToRTF(record1(idx3, 3))
									' Layouts: 1 is the description only; 2 adds tab and reader; 3
									' adds tab, reader, tab, zone number, space and zone
									' description; 4 puts the reader in brackets if present, then
									' tab zone number and tab zone description.
									Select Case dix
										Case 1
											xx2 = StringToRTF(record1(idx3, 3))
										Case 2
											xx2 = xx2 & tabRTF & StringToRTF(record1(idx3, 2))
										Case 3
											xx2 = xx2 & tabRTF & StringToRTF(record1(idx3, 2))
											xx2 = xx2 & tabRTF & StringToRTF(record1(idx3, 4))
											xx2 = xx2 & " " & StringToRTF(record1(idx3, 5))
										Case 4
											If record1(idx3, 2) <> "" Then
												xx2 = xx2 & " (" & StringToRTF(record1(idx3, 2)) & ")"
											End If
											xx2 = xx2 & tabRTF & StringToRTF(record1(idx3, 4))
											xx2 = xx2 & tabRTF & StringToRTF(record1(idx3, 5))
									End Select
									' The first row replaces the placeholder in place, and each
									' later row is added as a new \par line.
									If idx3 = 1 Then
										txt1 = Replace(xx, xx1, xx2, 1, 1, CompareMethod.Text)
										' If the line ended with \par, it is removed here so the
										' rows sit before it, and xxMan puts it back after the
										' last row.
										If StrEqual(Microsoft.VisualBasic.Strings.Right(txt1, 4), RTrim(parRTF)) = True Then
											txt1 = Mid(txt1, 1, Len(txt1) - 4)
											xxMan = True
										End If
									Else
										txt1 = txt1 & vbCrLf & "\par "
										If lenTABtoFirstParRTF = True Then txt1 = txt1 & tabRTF
										txt1 = txt1 & xx2
									End If
								Next idx3
								' The cut-off marker is two dotted lines, a line with the count of
								' rows not shown (RecsRead - maxAuthLines), and two more dotted
								' lines.
								If RecsRead > maxAuthLines + kx3 Then
									For idx3 = 1 To 2
										txt1 = txt1 & vbCrLf & "\par "
										If lenTABtoFirstParRTF = True Then txt1 = txt1 & tabRTF
										txt1 = txt1 & ".........."
									Next
									txt1 = txt1 & vbCrLf & "\par "
									If lenTABtoFirstParRTF = True Then txt1 = txt1 & tabRTF
									xx3 = "(" & using1I(LG(1162), RecsRead - maxAuthLines) & ")"
									xx2 = StringToRTF(xx3)
									txt1 = txt1 & xx2
									For idx3 = 1 To 2
										txt1 = txt1 & vbCrLf & "\par "
										If lenTABtoFirstParRTF = True Then txt1 = txt1 & tabRTF
										txt1 = txt1 & ".........."
									Next
								End If
								record1 = Nothing
								If xxMan = True Then
									xx = txt1 & RTrim(parRTF)
								Else
									xx = txt1
								End If
								NewFormatVorhanden = True
							End If
						Next
					End If
				End If
				' Template lines are joined again with CR+LF, since LineInput removed the line
				' ends.
				If txt2 = "" Then
					txt2 = xx
				Else
					txt2 = txt2 & vbCrLf & xx
				End If
			End While
			FileClose(iAscFile)
			' Setting rtb.Rtf parses the assembled text, and both PrintRTF and SaveRTF in
			' Indeterminate mode work from this result.
			rtb.Rtf = txt2
			ConvertRTF = True

Error_Noise:
			Exit Function
REtryOpening:
			Dim xErrNumber = Err.Number
			Dim xErrDescription = Err.Description
			MsgBoxDbg(GrundFile & vbCrLf & using1I(LG(772), xErrNumber) & vbCrLf & xErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
			Resume Error_Noise
		End If
	End Function
	' ------------------------------------------------------------------------------------------
	' FUNCTION: setup-print-parameters & print
	'		
	' ------------------------------------------------------------------------------------------
	Private Function PrintRTF() As Boolean
		' Errors 380 and 483 from setting printer properties are skipped, so printing goes on with
		' whatever settings were accepted.
		On Error GoTo Error_Handler
		With prnDoc.DefaultPageSettings
			If chkOrientation.CheckState = CheckState.Checked Then
				.Landscape = True
			Else
				.Landscape = False
			End If
		End With
		With prnDoc.PrinterSettings
			If chkSecondCopy.CheckState = CheckState.Checked Then
				.Copies = 2
			Else
				.Copies = 1
			End If
		End With
		Dim PaperBin As Integer
		' Each bin option's Tag holds the PaperSource RawKind assigned in Load; if no option is
		' checked, the page settings keep their current source.
		For idx As Short = 0 To 4
			If optPaperBin(idx).Checked = True Then
				Dim pSource As New System.Drawing.Printing.PaperSource
				PaperBin = valI(CStr(optPaperBin(idx).Tag), False)
				pSource.RawKind = PaperBin
				prnDoc.DefaultPageSettings.PaperSource = pSource
				Exit For
			End If
		Next

		' Margins are in hundredths of an inch, so 15 gives 0.15 inch on every side.
		With prnDoc.DefaultPageSettings.Margins
			.Left = 15
			.Top = 15
			.Right = 15
			.Bottom = 15
		End With
		rtb.PrintDocument = prnDoc
		rtb.SelPrint()
		PrintRTF = True

Error_Noise:
		Exit Function
Error_Handler:
		Dim xErrNumber = Err.Number
		Dim xErrDescription = Err.Description
		Select Case xErrNumber
			Case 380 ' Property Value
				Resume Next
			Case 483 ' PrinterName
				Resume Next
			Case Else
				MsgBoxDbg(using1I(LG(772), xErrNumber) & vbCrLf & xErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
				Resume Error_Noise
		End Select
	End Function

	' ------------------------------------------------------------------------------------------
	' FUNCTION: cbPrinter_ClickX
	'		Setup paper-bin (papier-fach)
	' OBERSERVATION: to test PaperSource's, need a Printer -> Me.rtb.PrintDocument = prnDoc
	' ------------------------------------------------------------------------------------------
	Private Sub cbPrinter_ClickX() Handles cbPrinter.ClickX
		' Fills xPSbin with the RawKind of each paper source on the newly selected printer, then
		' enables only those bin options 1 to 4 whose tag appears there.
		If Me.cbPrinter.ListIndex = -1 Then Exit Sub
		On Error GoTo Error_Handler
		MousePointer = 11
		SetCbPrinter(cbPrinter.ListIndex)
		Dim pSource As System.Drawing.Printing.PaperSource	' <- DOESN'T WORK WITHOUT "PaperSource"+"PrintDocument"
		' Per is the saved option index. It is set to -1 once that option is found enabled and
		' checked; otherwise option 0 is checked as a fallback.
		Dim Per As Short = CShort(GetSetting(AppTitle, "Settings", "printform01F_PaperBin", "0"))
		Dim xIdxFound As Boolean
		Dim iRawKind As Integer
		Dim xPaperBin As Integer = prnDoc.PrinterSettings.PaperSources.Count
		' Sized Count + 1, so the array has an element even when the printer reports no sources;
		' the search loop then does not run and options 1 to 4 are disabled.
		Dim xPSbin(xPaperBin) As Integer
		xPaperBin = xPaperBin - 1
		If xPaperBin >= 0 Then
			For idx3 As Integer = 0 To xPaperBin
				pSource = prnDoc.PrinterSettings.PaperSources.Item(idx3)
				iRawKind = pSource.RawKind
				xPSbin(idx3) = iRawKind
			Next
		End If

		' Option 0 is never disabled here, so there is always a bin to fall back on.
		For optIdx As Short = 1 To 4
			xIdxFound = False
			For Idx3 As Integer = 0 To xPaperBin
				If xPSbin(Idx3) = valI(CStr(Me.optPaperBin(optIdx).Tag), False) Then
					xIdxFound = True
					Exit For
				End If
			Next
			Me.optPaperBin(optIdx).Enabled = xIdxFound
			If xIdxFound Then
				If optIdx = Per Then
					Me.optPaperBin(optIdx).Checked = True : Per = -1
				End If
			End If
		Next

		If Per >= 0 Then Me.optPaperBin(0).Checked = True

Error_Noise:
		MousePointer = 0
		Exit Sub
Error_Handler:
		Dim xErrNumber = Err.Number
		Dim xErrDescription = Err.Description
		Select Case xErrNumber
			Case 380 ' Property Value
				' An unreadable source list counts as not found, so the bin option is disabled
				' instead of aborting the update.
				xIdxFound = False
				Resume Next
			Case 483 ' PrinterName
				xIdxFound = False
				Resume Next
			Case Else
				MsgBoxDbg(using1I(LG(772), xErrNumber) & vbCrLf & xErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
				Resume Error_Noise
		End Select
	End Sub
	' ------------------------------------------------------------------------------------------
	' FILE-FORMAT (RTF oder ASCII -> also die 3 Orientation usw. ausblenden)
	' ------------------------------------------------------------------------------------------
	Dim xFileValue As System.Windows.Forms.CheckState
	''' <summary>
	''' The three states mean print only (Unchecked), save only (Checked), and print and save
	''' (Indeterminate), and the controls and OK caption follow the chosen state.
	''' </summary>
	Private Sub chkFileRTF_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFileRTF.CheckStateChanged
		With chkFileRTF
			' Leaving Checked is always redirected to Indeterminate. Setting CheckState raises
			' this event again with xFileValue already Indeterminate, so the Indeterminate branch
			' then runs.
			If xFileValue = System.Windows.Forms.CheckState.Checked Then
				xFileValue = System.Windows.Forms.CheckState.Indeterminate
				.CheckState = System.Windows.Forms.CheckState.Indeterminate : Exit Sub
			End If
			Select Case .CheckState
				Case System.Windows.Forms.CheckState.Unchecked
					frmPaperBin.Enabled = True
					chkOrientation.Enabled = True
					chkSecondCopy.Enabled = True
					.Text = CStr(.Tag)
					cmdOk.Text = LG(20)
				Case System.Windows.Forms.CheckState.Checked
					frmPaperBin.Enabled = False
					chkOrientation.Enabled = False
					chkSecondCopy.Enabled = False
					.Text = CStr(.Tag)
					cmdOk.Text = LG(9)
				Case System.Windows.Forms.CheckState.Indeterminate
					frmPaperBin.Enabled = True
					chkOrientation.Enabled = True
					chkSecondCopy.Enabled = True
					.Text = CStr(.Tag) & " [+]"
					cmdOk.Text = LG(20)
			End Select
			xFileValue = .CheckState
		End With
	End Sub
	' ------------------------------------------------------------------------------------------
	' PRINT-MASKE verlassen, Cancel
	' ------------------------------------------------------------------------------------------
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

		' The caller sees Cancel through DialogResult; unlike Unload, no settings are saved on
		' this path.
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = DialogResult.Cancel

	End Sub

	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

		' DialogResult is set only on success, so after a failure the dialog stays open for
		' another try.
		If cmdOkX_Click() = True Then
			UnloadMode = CONSTS.UnloadModeEnum.ulOk
			Me.DialogResult = DialogResult.OK
		End If

	End Sub
	' ========================================================================================= 
	' CMD conversion & print
	' ========================================================================================= 
	Private Function cmdOkX_Click() As Boolean
		Dim kx As Integer
		Dim xlvItem As ListViewItem
		Dim GrundFile As String
		Dim SaveRtf01 As Boolean, StammTypNr As Integer, StammNr As Integer

		' A nonzero pointer means a run is already in progress, so a second click only beeps.
		If MousePointer <> 0 Then   'HourGlass or <whatsoever>, don't overwrite anything else but if free
			BeepZ()
			Exit Function
		End If

		MousePointer = 11
		If xxStammNr > 0 Then
			IsMultiSelect = False
		Else
			' IsMultiSelect, DoAll and DoNone control the overwrite prompts in SaveRTF and are
			' reset for each run.
			IsMultiSelect = (els5F.lv1.SelectCount > 1)
		End If
		DoAll = False : DoNone = False
		' The original caption is kept in the Tag, and Panic_OUT restores it on success and on
		' failure alike.
		lblInfo.Tag = lblInfo.Text

		' In print-only mode the template is loaded into the RichTextBox and its RTF is written to
		' a per-session file, which ConvertRTF then reads instead of the template itself.
		If chkFileRTF.CheckState = CheckState.Unchecked Then
			' ausgefuellte Templatefile (*.Rtf) bei Options aussuchen & per RichTextBox einlesen
			On Error GoTo Error_Template
			GrundFile = AppDir & using1S("form01#.rtf", xLG_xx(xLG_PG))
			rtb.LoadFile(GrundFile)
			' ausgefuellte RTF-File schreiben
			Dim iFilename_Rtf As Integer = FreeFile()
			GrundFile = AppDir & TS_SESSION_ID & using1S("form01#.$$$", xLG_xx(xLG_PG))
			FileOpen(iFilename_Rtf, GrundFile, OpenMode.Output, OpenAccess.Default)
			txt1 = rtb.Rtf	' <-----------------als Text !!!!!!!!
			Print(iFilename_Rtf, txt1)
			FileClose(iFilename_Rtf)
		End If

		' einen oder mehrere Stammsaetze bearbeiten
		On Error GoTo Error_Handling

		If xxStammNr > 0 Then
			Dim xxZeile As String
			xxZeile = NameVorname(stammF._txtEdit_1.Text, stammF._txtEdit_2.Text)
			If chkFileRTF.CheckState = CheckState.Checked Then
				lblInfo.Text = xxZeile & " .........."
			Else
				lblInfo.Text = using1S(LG(769), xxZeile)
			End If
			lblInfo.Refresh()
			StammTypNr = valI(stamm.StammTyp.Value, False)
			StammNr = xxStammNr
			If ConvertRTF(StammTypNr, StammNr) = False Then GoTo Panic_OUT
			' Saves in Checked and Indeterminate modes and prints in Unchecked and Indeterminate
			' modes; a skipped save also skips the print.
			If chkFileRTF.CheckState > 0 Then
				SaveRtf01 = SaveRTF(StammNr)
			Else
				SaveRtf01 = True
			End If
			If SaveRtf01 = True Then
				If chkFileRTF.CheckState <> CheckState.Checked Then
					If PrintRTF() = False Then
						GoTo Panic_OUT
					End If
				End If
			End If
		Else
			With els5F.lv1
				For kx = 0 To .SelectCount - 1
					xlvItem = .SelectedItems.Item(kx)
					If chkFileRTF.CheckState = CheckState.Checked Then
						lblInfo.Text = xlvItem.Text & " .........."
					Else
						lblInfo.Text = using1S(LG(769), xlvItem.Text)
					End If
					lblInfo.Refresh()
					' Each list item's Name holds the record type in part 1 and the record number
					' in part 2.
					StammTypNr = valI(tvlv_SplitX(xlvItem.Name, 1), False)
					StammNr = valI(tvlv_SplitX(xlvItem.Name, 2), False)
					' The first failing record stops the loop, so records after it are not
					' handled.
					If ConvertRTF(StammTypNr, StammNr) = False Then GoTo Panic_OUT
					If chkFileRTF.CheckState > 0 Then
						SaveRtf01 = SaveRTF(StammNr)
					Else
						SaveRtf01 = True
					End If
					If SaveRtf01 = True Then
						If chkFileRTF.CheckState <> CheckState.Checked Then
							If PrintRTF() = False Then
								GoTo Panic_OUT
							End If
						End If
					End If
				Next kx
			End With
		End If
		' OUT
		cmdOkX_Click = True

' Success also falls through here, so cleanup runs on every path.
Panic_OUT:
		lblInfo.Text = CStr(lblInfo.Tag)
		MousePointer = 0
		Exit Function
Error_Template:
		Dim xErrNumber = Err.Number
		Dim xErrDescription = Err.Description
		MsgBoxDbg(GrundFile & vbCrLf & using1I(LG(772), xErrNumber) & vbCrLf & xErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
		Resume Panic_OUT
Error_Handling:
		Dim xxErrNumber = Err.Number
		Dim xxErrDescription = Err.Description
		MsgBoxDbg(using1I(LG(772), xxErrNumber) & vbCrLf & xxErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
		Resume Panic_OUT
	End Function

	Private Sub printform01F_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' F1 opens help only when no modifier key is held.
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then 'CTRL/ALT/SHIFT nicht belegt
			Select Case eventArgs.KeyCode
				Case Keys.F1
					els5F.ShowHelpContextID(2700)
			End Select
		End If
	End Sub

	Private Sub printform01F_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub


	Dim xxStammNr As Integer
	Dim IsMultiSelect As Boolean
	Dim DoAll As Boolean
	Dim DoNone As Boolean

	' ==========================================================================================

	Private Sub printform01F_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

		Dim cbIdx As Integer, mip As String, xx As String
		Dim Per As Integer
		Dim idx As Integer

		' Guards against running setup twice; the Disposed handler clears the flag.
		If FormLoaded = True Then Exit Sub
		FormLoaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading

		Me.CenterToParent()
		' A record number in the form's Tag selects single-record mode; zero or no number means
		' the selection in els5F.lv1 is used.
		xxStammNr = valI(CStr(Me.Tag), False)	' stammF.stammNr.Text is sometimes not set ????
		Me.Text = ELS5_INFO & LG(1152) '  "Konvertieren & Drucken"

		' prnDoc is the RichTextBox's own PrintDocument, so printer and page settings made here
		' apply when it prints.
		prnDoc = rtb.PrintDocument

		frmPaperBin.Text = LG(1153) ' "Papierschacht:"
		frmPaperBin.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		optPaperBin(0).Text = LG(1154) ' "oben (Standard)"
		' Each Tag is the PaperSource RawKind sent to the printer for that option, and
		' cbPrinter_ClickX compares the tags with the printer's sources to enable the options.
		optPaperBin(0).Tag = "15"
		optPaperBin(1).Text = LG(1155) ' "oben"
		optPaperBin(1).Tag = "1"
		optPaperBin(2).Text = LG(1156) ' "mitte"
		optPaperBin(2).Tag = "3"
		optPaperBin(3).Text = LG(1157) ' "unten"
		optPaperBin(3).Tag = "2"
		optPaperBin(4).Text = LG(1158) ' "manuell"
		optPaperBin(4).Tag = "4"

		' Restores the saved printer if it is still installed; otherwise the first installed
		' printer is chosen.
		xx = GetSetting(AppTitle, "Settings", "printform01F_PrnDeviceName", PrinterDeviceName)	' as set by DOS-"Mappe"
		cbIdx = -1
		For idx = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
			mip = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(idx)
			Per = Me.cbPrinter.AddItem(mip, -1)
			If mip = xx Then
				cbIdx = Per
			End If
		Next
		If Me.cbPrinter.ListCount > 0 Then
			If cbIdx >= 0 Then
				Me.cbPrinter.ListIndex = cbIdx
			Else
				Me.cbPrinter.ListIndex = 0
			End If
		End If

		frmPaperX.Text = LG(1159) ' "Druckoptionen: "
		frmPaperX.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		chkOrientation.Text = LG(1160) ' "orientiere im Querformat"
		chkSecondCopy.Text = LG(1161) ' "druck Zweitexemplar"
		chkFileRTF.Text = StammNrRTF()
		' The Tag keeps the plain caption so the CheckStateChanged handler can add or remove the "
		' [+]" mark.
		chkFileRTF.Tag = chkFileRTF.Text

		If xxStammNr > 0 Then
			Dim xxName As String
			xxName = NameVorname(stammF._txtEdit_1.Text, stammF._txtEdit_2.Text)
			Dim xFeldX As String
			Dim StammTypNr As Integer = valI(stamm.StammTyp.Value, False)
			xFeldX = UCase(xFeld(StammTypNr, 4))
			lblInfo.Text = Format2(xxName, xFeldX)
		Else
			lblInfo.Text = Format2(els5F.lblTitle.Text, els5F.sb2.Items(0).Text)
		End If

		cmdOk.Text = LG(20)	' "&weiter"
		cmdEsc.Text = LG(10)	' "&zurück"
		' ---------------------------- Druck-Template ----------------------------------------------------------------------
		dbField(01) = "StammNr"
		dbField(02) = "ST_Beschreibung"
		dbField(03) = "TT_Beschreibung"
		dbField(04) = "KartenNr"
		dbField(05) = "Name"
		dbField(06) = "Vorname"
		dbField(07) = "Feld1"
		dbField(08) = "Feld2"
		dbField(09) = "Feld3"
		dbField(10) = "Gueltig_von"
		dbField(11) = "Gueltig_bis"
		dbField(12) = "Bemerkung"
		dbField(13) = "now(*)"
		dbField(14) = "date(now(*))"
		dbField(15) = "BERECHTIGUNGEN_LISTE_1"
		dbField(16) = "BERECHTIGUNGEN_LISTE_2"
		dbField(17) = "BERECHTIGUNGEN_LISTE_3"
		dbField(18) = "BERECHTIGUNGEN_LISTE_4"
		' ---------------------------- Druck-Inhalt ------------------------------------------------------------------------
		txField(1) = StringToRTF(LG(522))
		txField(2) = "" ' calculated
		txField(3) = StringToRTF(LG(523))
		txField(4) = StringToRTF(karte)
		txField(5) = StringToRTF(LG(3))
		txField(6) = StringToRTF(LG(509))
		txField(7) = ""
		txField(8) = ""
		txField(9) = ""
		txField(10) = StringToRTF(LG(525))
		txField(11) = StringToRTF(LG(526))
		txField(12) = StringToRTF(LG(527))
		txField(13) = StringToRTF(LG(208))
		txField(14) = StringToRTF(LG(452)) 'date(now(*))
		' ---------------------------- Druck-Parameter ---------------------------------------------------------------------
		xFileValue = CheckState.Unchecked ' if == checked feezes at checked
		' These assignments raise the checkbox handlers, which is how the control states and the
		' OK caption get set up for the restored mode.
		chkOrientation.CheckState = CCheckBoxState(valI(GetSetting(AppTitle, "Settings", "printform01F_Orientation", "0"), False))
		chkSecondCopy.CheckState = CCheckBoxState(valI(GetSetting(AppTitle, "Settings", "printform01F_SecondCopy", "0"), False))
		chkFileRTF.CheckState = CCheckBoxState(valI(GetSetting(AppTitle, "Settings", "printform01F_FileRTF", "0"), False))
	End Sub

	Private Sub printform01F_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub

End Class
