' Moves Mandant data during an import. It links devices and Stamms to Mandant 1, lets the user
' pick a Mandant, and rewrites the columns of imported rows so that source numbers become free
' destination numbers. The Check_*Field functions are called once per column, where ColNo = 1
' starts a row and RowNo = 1 marks the first row. They are then called once with ColNo = -1 to
' finish the row, and they keep the row state in Static locals. Devices, Stamms, Gruppen and
' Zeitzonen must be handled first, because they fill the module-level SourceToDest arrays that the
' link-table checks read later to translate foreign keys. Check_Table decides which tables take
' part for a given Mandant.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module IMPMNDT
	
	''' <summary>
	''' Holds the text of the list item chosen in Select_Mandant.
	''' </summary>
	Public MandantDesc As String
    ''' <summary>
    ''' Set by Split_Optionen; in Check_DeviceField it decides whether devices of types 10 to 13
    ''' keep their Status.
    ''' </summary>
    Public OPT_ONLINE2 As Boolean
	''' <summary>
	''' Flags decoded from the options word by Split_Optionen.
	''' </summary>
	Public OPT_MODEM, USE_AREA_ZUO, OPT_AUTOMATEN, OPT_PRO_TRSMODE As Boolean
	
	''' <summary>
	''' Maps a source DeviceNr (the index) to the DeviceNr it gets in the destination. It is sized
	''' on the first row of Check_DeviceField and read by every check that rewrites a DeviceNr or
	''' HandheldNr.
	''' </summary>
	Private dSourceToDest() As Integer
	''' <summary>
	''' Same mapping for GruppenNr. It is filled by Check_GruppeField and read by
	''' Check_DeviceGpZuordnungField and Check_GruppenZuordnungField.
	''' </summary>
	Private gSourceToDest() As Integer
	''' <summary>
	''' Same mapping for StammNr. It is filled by Check_StammField and read by
	''' Check_DeviceRechteField, Check_StammPicDataField and Check_GruppenZuordnungField.
	''' </summary>
	Private sSourceToDest() As Integer
	''' <summary>
	''' Same mapping for ZeitzonenNr, with indices 0 to 32, filled by Check_ZeitzoneField.
	''' </summary>
	Private zSourceToDest() As Integer
	
	
	''' <summary>
	''' Links every row of quadalin.Devices to Mandant 1 through quadalin.MandantenDevice, shows
	''' progress on importF, and commits once after all inserts. Returns True on success or when
	''' there are no devices. Primary key clashes are passed as ignorable, so an existing link does
	''' not stop the loop.
	''' </summary>
	Public Function Insert_MandantenDevice() As Boolean
		Dim reccount As Integer
		Dim recarray(,) As String
		Dim dbtable, dbfields, xwhere As String
		Dim order_by As String
		Dim valid As Boolean
		Dim i, tot_count, xcmd_numb As Integer
		Dim xdevicenr As String
		Dim xstatus As Single
		Dim percent As Single
		
		dbtable = "quadalin.Devices"
		dbfields = "DeviceNr"
		
		'find all devices
		xwhere = ""
		order_by = "order by DeviceNr asc"
		' Get_Count signals failure by setting valid to True, so the function then leaves with its
		' default False.
		tot_count = Get_Count(dbtable, 0, valid, "")
		If valid = True Then Exit Function
		If tot_count = 0 Then
			Insert_MandantenDevice = True
			Exit Function
		End If
		
		' Holds one row per device; records are read into rows from index 1 on.
		ReDim recarray(tot_count, 1)
		If ReadXRowsXFields(dbtable, dbfields, xwhere, order_by, 1, tot_count, recarray, 100, reccount, valid) = False Then
			Erase recarray
			Exit Function
		End If
		
		With importF
			.lblElsDb(4).Text = "MandantenDevice :"
			.lblElsDb(4).Refresh()
			.lblElsDb(7).Text = "0"
			.lblElsDb(7).Refresh()
		End With
		' percent is the number of records per percent step. With 250 devices it is 2.5, so record
		' 125 gives xstatus 50.
		percent = tot_count / 100
		importF.lblElsDb(5).Text = CStr(tot_count)
		importF.lblElsDb(5).Refresh()
		Dim sqlcmd As String
		sqlcmd = "EXECUTE IMMEDIATE insert into quadalin.MandantenDevice values ("
		For i = 1 To reccount
			xdevicenr = recarray(i, 1)
			' Each insert holds the device number followed by Mandant 1. A failing statement ends
			' the function with False before the commit.
			If SendWsqlExec(sqlcmd & xdevicenr & ", " & "1)", xcmd_numb, IGNORE_PRIMARYKEY_ERROR, valid) = False Then
				Exit Function
			End If
			
			xstatus = i / percent ' progress bar
			' Writes the bar only when the rounded value changes and clamps it to Maximum;
			' DoEvents lets the form repaint during the loop.
			If importF.pb1.Value <> CInt(xstatus) Then
				If CInt(xstatus) < importF.pb1.Maximum Then
					importF.pb1.Value = CInt(xstatus)
					System.Windows.Forms.Application.DoEvents()
				Else
					importF.pb1.Value = importF.pb1.Maximum
				End If
			End If
			' The count label is only written on the last record, followed by pause(200).
			If i = tot_count Then
				importF.lblElsDb(7).Text = CStr(i)
				pause(200)
			End If
		Next 
		
		' All inserts form one unit of work; if the commit fails, it is rolled back and the
		' function returns False.
		If Commit() = False Then
			
			Rollback()
			Exit Function
			
		End If
		Insert_MandantenDevice = True
		
	End Function
	
	''' <summary>
	''' Works like Insert_MandantenDevice for quadalin.Stamms and quadalin.MandantenStamm, but
	''' without progress display. Each StammNr is linked to Mandant 1 and everything is committed at
	''' the end.
	''' </summary>
	Public Function Insert_MandantenStamm() As Boolean
		
		Dim reccount As Integer
		Dim recarray(,) As String
		Dim dbtable, dbfields, xwhere As String
		Dim order_by As String
		Dim valid As Boolean
		Dim i, tot_count, xcmd_numb As Integer
		Dim xstatus As String
		
		dbtable = "quadalin.Stamms"
		dbfields = "StammNr"
		
		xwhere = ""
		order_by = "order by StammNr asc"
		tot_count = Get_Count(dbtable, 0, valid, "")
		If valid = True Then Exit Function
		If tot_count = 0 Then
			Insert_MandantenStamm = True
			Exit Function
		End If
		
		ReDim recarray(tot_count, 1)
		If ReadXRowsXFields(dbtable, dbfields, xwhere, order_by, 1, tot_count, recarray, 100, reccount, valid) = False Then
			Erase recarray
			Exit Function
		End If
		
		Dim sqlcmd As String
		sqlcmd = "EXECUTE IMMEDIATE insert into quadalin.MandantenStamm values ("
		For i = 1 To reccount
			' xstatus here just holds the StammNr text of the current record.
			xstatus = recarray(i, 1)
			If SendWsqlExec(sqlcmd & xstatus & ", " & "1)", xcmd_numb, IGNORE_PRIMARYKEY_ERROR, valid) = False Then
				Exit Function
			End If
		Next 
		
		If Commit() = False Then
			
			Rollback()
			Exit Function
			
		End If
		Insert_MandantenStamm = True
		
	End Function
	
	''' <summary>
	''' Decodes the options bit mask into the module flags. Example: &amp;H1082 sets OPT_ONLINE2
	''' (&amp;H2), OPT_HAENDLER (&amp;H80) and OPT_PRO_TRSMODE (&amp;H1000) and leaves the others
	''' False. Either &amp;H1000 or &amp;H2000 turns on OPT_PRO_TRSMODE.
	''' </summary>
	Public Sub Split_Optionen(ByVal Optionen As Integer)
		
		OPT_ONLINE2 = (Optionen And &H2) = &H2
		OPT_MODEM = (Optionen And &H10) = &H10
		USE_AREA_ZUO = (Optionen And &H20) = &H20
		OPT_AUTOMATEN = (Optionen And 64) = 64
        OPT_HAENDLER = (Optionen And 128) = 128
        OPT_PRO_TRSMODE = ((Optionen And &H1000) = &H1000) Or ((Optionen And &H2000) = &H2000)
		
	End Sub
	
    ''' <summary>
    ''' Set by Split_Optionen from bit 128. When True, Check_DeviceField and Check_StammField also
    ''' write MandantenDevice and MandantenStamm links for reused records.
    ''' </summary>
    Public OPT_HAENDLER As Boolean    'handelmandant
	
	''' <summary>
	''' Fills selectF with Mandanten from quadalin.VMandanten and shows it as a dialog. On OK it
	''' returns True with the picked number in MandantNr. On entry MandantNr is both the row count
	''' to read and the entry to preselect.
	''' </summary>
	Public Function Select_Mandant(ByVal MaxUsedMndtDestDb As Integer, ByRef MandantNr As Integer) As Boolean
		Dim recarray(,) As String
		Dim itm As System.Windows.Forms.ListViewItem
		Dim xstr As String
		Dim listcount As Integer
		Dim xnumb As Integer
		Dim xwhere, xdbfields, xorder As String
		Dim dispstr As String
		Dim reccount As Integer
		Dim i As Integer
		Dim valid As Boolean
		
		' With MaxUsedMndtDestDb = 1, Mandant 0 is listed too, so one more row is read; otherwise
		' only numbers above 0 appear. Example: MandantNr 3 reads 4 rows from 0 in the first case
		' and 3 rows from 1 in the second.
		If MaxUsedMndtDestDb = 1 Then
			listcount = MandantNr + 1
			xwhere = "where MandantNr >= 0"
		Else
			listcount = MandantNr
			xwhere = "where MandantNr > 0"
		End If
		
        ReDim recarray(listcount, 2)
        xdbfields = "MandantNr,Beschreibung"
        xorder = "order by MandantNr asc"
        If ReadXRowsXFields("quadalin.VMandanten", xdbfields, xwhere, xorder, 2, listcount, recarray, 100, reccount, valid) = False Then
            Erase recarray
            Exit Function
        End If

        'set column header in listview
        With selectF
            .Text = lg(69)
            .lblSelect.Text = lg(70)
            With .lvSelect
                .Columns.Clear()
                .Items.Clear()
				' The column width is worked out in twips as the list width less 630 plus 285,
				' then converted back to pixels.
				.Columns.Add(lg(71), CInt(VB6.TwipsToPixelsX(285 + (VB6.PixelsToTwipsX(.Width) - 630))), System.Windows.Forms.HorizontalAlignment.Left)
				.MultiSelect = False
				
				For i = 1 To reccount
					xnumb = valI(recarray(i, 1))
					' The item key is 'M-' followed by the number passed through str0 with width
					' 4; the text comes from Format2 of number and description.
					xstr = using1S("M-#", str0(xnumb, 4))
					dispstr = Format2(recarray(i, 1), recarray(i, 2))
					itm = .Items.Add(xstr, dispstr, 2)
					If xnumb = MandantNr Then itm.Selected = True
				Next 
			End With
		End With
		Erase recarray
		
		ScreenMousePointer = 0
		
		If selectF.ShowDialog = System.Windows.Forms.DialogResult.OK Then
			xstr = CStr(selectF.Tag)
			' Drops the first two characters of the Tag, the length of the 'M-' key prefix, so a
			' Tag of 'M-0005' gives 5.
			MandantNr = valI(VB.Mid(xstr, 3))
			
			MandantDesc = selectF.lvSelect.SelectedItem.Text
			selectF.Unload()

			Select_Mandant = True
		Else
			selectF.Unload()
		End If
		
	End Function
	
	''' <summary>
	''' Rewrites one column value of a device row imported into Mandant MandantNr or, with ColNo =
	''' -1, finishes the row. Column calls replace DeviceNr, FF serials and MandantNr with
	''' placeholders and remember type, serial and description in Static locals. The finishing call
	''' picks the destination DeviceNr, records it in dSourceToDest and fills the placeholders in
	''' xrecord. A False result from it means a lookup failed, a statement failed or the user chose
	''' Yes to stop.
	''' </summary>
	Public Function Check_DeviceField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal MandantNr As Integer, ByVal ColName As String, ByRef NullOk As Boolean, ByRef xrecord As String, ByRef NewDeviceNr As String) As Boolean
		Static devtype, serienr, farbname As String
		Static oldDeviceNr As Integer
		Dim xstr1, xstr2, xcmd As String
		Dim newdevnr, newfserienr, returncode As Integer
		Dim xctrl, xdbfield, xrecsel As String
		Dim valid, valid2, mResult As Boolean
		
		
		NewDeviceNr = ""
		
		' For Mandant 0 nothing is renumbered; only the MandantNr column is set to 0.
		If MandantNr = 0 Then
			If ColNo = -1 Then
				Check_DeviceField = True
				Exit Function
			End If
			
			Select Case ColName
				Case "MandantNr"
					xrecord = "0"
			End Select
			
			Check_DeviceField = True
			Exit Function
		End If
		
		If ColNo = -1 Then
			
			xctrl = "quadalin.Devices"
			xdbfield = "max(DeviceNr)"
			xrecsel = ""
			' Get_Result flags failure with valid2 = True. New device numbers start at 10001: a
			' maximum below 10000 gives 10001, and a maximum of 10500 gives 10501.
			newdevnr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
			If valid2 = True Then Exit Function
			If newdevnr < 10000 Then
				newdevnr = 10001
			Else
				newdevnr = newdevnr + 1
			End If
			
			xdbfield = "DeviceNr"
			' Looks for a destination device with the same type and serial; single quotes are
			' doubled so the values stay inside the SQL literals.
			xrecsel = "where DeviceTyp='" & Replace(devtype, "'", "''") & "' and DeviceSerienNr='" & Replace(serienr, "'", "''") & "'"
			newfserienr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
			If valid2 = True Then Exit Function
			
			' A match is reused instead of inserting a duplicate, except for type FF, which always
			' takes the branch that assigns a new device and serial.
			If newfserienr > 0 And devtype <> "FF" Then
				'es gibt die FSerienNr schon! (control 124)
				xstr2 = devtype & "." & serienr & " - "
				xstr2 = xstr2 & lg(72) & ": " & oldDeviceNr
				xstr2 = xstr2 & " (" & farbname & ")"
				
				xstr1 = using1S(lg(73), xstr2)
				Call WriteLogfile(xstr1, True)
				' The question defaults to No. Yes leaves with False; No goes on and reuses the
				' existing device.
				If MsgBox(xstr1 & vbCrLf & lg(38), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
					Exit Function
				End If
				NewDeviceNr = CStr(newfserienr)
				dSourceToDest(oldDeviceNr) = newfserienr
				
				xdbfield = "MandantNr"
				xrecsel = "where DeviceNr=" & NewDeviceNr
				xstr1 = Get_Field(xctrl, xdbfield, xrecsel, valid2)
				If valid2 = True Then Exit Function 'control 125
				' If the reused device belongs to another Mandant, it is set to Mandant 0, and
				' with OPT_HAENDLER a MandantenDevice row for its former Mandant is inserted.
				If xstr1 = "0" Then
					
					mResult = True
				Else
					xstr2 = "MandantNr=0"
					xcmd = "EXECUTE IMMEDIATE update quadalin.Devices set " & xstr2
					xrecsel = "where DeviceNr=" & NewDeviceNr
					mResult = SendWsqlExec(xcmd & " " & xrecsel, returncode, 0, valid)
					If mResult = True Then
						If OPT_HAENDLER = True Then
							xstr2 = NewDeviceNr & "," & xstr1
							mResult = SendWsqlExec("EXECUTE IMMEDIATE insert into quadalin.MandantenDevice" & " values (" & xstr2 & ")", returncode, IGNORE_PRIMARYKEY_ERROR, valid)
						End If
					End If
				End If
				
				' With OPT_HAENDLER, the reused device is also linked to the target Mandant,
				' passing primary key clashes as ignorable.
				If mResult = True Then
					If OPT_HAENDLER = True Then
						xstr2 = NewDeviceNr & "," & CStr(MandantNr)
						mResult = SendWsqlExec("EXECUTE IMMEDIATE insert into quadalin.MandantenDevice" & " values (" & xstr2 & ")", returncode, IGNORE_PRIMARYKEY_ERROR, valid)
					End If
				End If
				NullOk = True
				' MandantNr is a ByVal copy, so setting it to 0 only makes the $(MANDANTNR)
				' placeholder below become 0 for this row.
				MandantNr = 0
				
			Else
				NewDeviceNr = CStr(newdevnr)
                dSourceToDest(oldDeviceNr) = newdevnr
				' FF devices get the next FF serial, one above the current maximum DeviceSerienNr
				' of type FF.
				If devtype = "FF" Then
					
					xctrl = "quadalin.Devices"
					xdbfield = "max(DeviceSerienNr)"
					xrecsel = "where DeviceTyp = 'FF'"
					newfserienr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
					If valid2 = True Then Exit Function
					
					newfserienr = newfserienr + 1
				End If
				
				mResult = True
			End If
			
			xstr2 = xrecord
			' Replace from position 1 with count 1 and text comparison fills only the first
			' occurrence of each placeholder and ignores case.
			xrecord = Replace(xstr2, "$(DEVICENR)", NewDeviceNr, 1, 1, 1)
			
			If devtype = "FF" Then
				xstr2 = xrecord
				' The new FF serial is written through str0 with width 8.
				xrecord = Replace(xstr2, "$(SERIALNR)", str0(newfserienr, 8), 1, 1, 1)
			End If
			
			xstr2 = xrecord
			xrecord = Replace(xstr2, "$(MANDANTNR)", CStr(MandantNr), 1, 1, 1)
			
			Check_DeviceField = mResult
			Exit Function
			
		End If
		
		' ColNo = 1 starts a new row and clears the remembered values. On the first row the
		' mapping array is sized from max(DeviceNr), so source indices run from 0 to that maximum.
		If ColNo = 1 Then

            If RowNo = 1 Then

                xctrl = "quadalin.Devices"
                xdbfield = "min(DeviceNr)"
                xrecsel = ""
                Get_Result(xctrl, xdbfield, xrecsel, valid2)
                If valid2 = True Then Exit Function
                xdbfield = "max(DeviceNr)"
                newdevnr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
                If valid2 = True Then Exit Function
                ReDim dSourceToDest(newdevnr)
            End If

            devtype = ""
            serienr = ""
            farbname = ""
            oldDeviceNr = 0
        End If
		
        ' DeviceTyp has to arrive before DeviceSerienNr for an FF serial to be swapped for its
        ' placeholder. All columns must arrive before the ColNo = -1 call that reads these Static
        ' values.
        Select Case ColName
            Case "DeviceNr"
                oldDeviceNr = valI(xrecord)
                xrecord = "$(DEVICENR)"
            Case "DeviceTyp"
                devtype = xrecord
            Case "DeviceSerienNr"
                serienr = xrecord
                If devtype = "FF" Then xrecord = "$(SERIALNR)"
            Case "LeserNr"
                ' NullOk is True exactly when the value is empty.
                NullOk = xrecord = ""
            Case "TCP_HostAdresse"
                NullOk = xrecord = ""
            Case "TCP_HostPort"
                
            Case "Beschreibung"
                farbname = xrecord
                
            Case "DX_S1"
                NullOk = xrecord = ""
            Case "DX_S2"
                ' DX_S2 and DX_T2 are always emptied and allowed to be null.
                xrecord = ""
                NullOk = True
            Case "DX_T2"
                xrecord = ""
                NullOk = True
            Case "Status"
                ' Without OPT_ONLINE2, devices of types 10 to 13 get Status 0.
                Select Case devtype
                    Case "10", "11", "12", "13"
                        If OPT_ONLINE2 = False Then xrecord = "0"
                End Select
            Case "MandantNr"
                xrecord = "$(MANDANTNR)"
        End Select
		
	End Function
	
	''' <summary>
	''' Translates HandheldNr and DeviceNr through dSourceToDest; a HandheldNr of 0 or less stays
	''' unchanged.
	''' </summary>
	Public Sub Check_DeviceZuordnungField(ByVal ColName As String, ByRef xrecord As String)
		Dim xoldnumb As Integer
		Select Case ColName
			Case "HandheldNr"
				xoldnumb = valI(xrecord)
				
				If xoldnumb <= 0 Then Exit Sub
				xrecord = CStr(dSourceToDest(xoldnumb))
				Exit Sub
			Case "DeviceNr"
				xoldnumb = valI(xrecord)
				' A number that was never mapped yields 0, the initial value left by ReDim.
				xrecord = CStr(dSourceToDest(xoldnumb))
		End Select
	End Sub
	
	''' <summary>
	''' Translates DeviceNr and ZeitzonenNr through their mapping arrays; other columns pass through
	''' unchanged.
	''' </summary>
	Public Sub Check_MfsSpsZuordnungField(ByVal ColName As String, ByRef xrecord As String)
		Dim xoldnumb As Integer
		Select Case ColName
			Case "DeviceNr"
				xoldnumb = valI(xrecord)
				xrecord = CStr(dSourceToDest(xoldnumb))
			Case "ZeitzonenNr"
				xoldnumb = valI(xrecord)
				xrecord = CStr(zSourceToDest(xoldnumb))
		End Select
	End Sub
	
	''' <summary>
	''' Group counterpart of Check_DeviceField. Column calls keep the source GruppenNr and put a
	''' placeholder in its place; the ColNo = -1 call assigns the next GruppenNr and fills the
	''' placeholder. With Mandant 0, only the MandantNr column changes, to 1.
	''' </summary>
	Public Function Check_GruppeField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal MandantNr As Integer, ByVal ColName As String, ByRef NullOk As Boolean, ByRef xrecord As String) As Boolean
		Static oldGruppenNr As Integer
		Dim xctrl, xdbfield, xrecsel As String
		Dim xstr1, xstr2 As String
		Dim xnewnumb, xoldnumb As Integer
		Dim valid2 As Boolean
		
		If MandantNr = 0 Then
			If ColNo = -1 Then
				Check_GruppeField = True
				Exit Function
			End If
			
			Select Case ColName
				Case "MandantNr"
					xrecord = "1"
			End Select
			
			Check_GruppeField = True
			Exit Function
		End If
		
		If ColNo = -1 Then
			
			xctrl = "quadalin.Gruppen"
			xdbfield = "max(GruppenNr)"
			xrecsel = ""
			' New group numbers start at 1001: a maximum below 1000 gives 1001, and 1500 gives
			' 1501. Groups are never matched to an existing one.
			xoldnumb = Get_Result(xctrl, xdbfield, xrecsel, valid2)
			If valid2 = True Then Exit Function 'control 135
			
			If xoldnumb < 1000 Then
				xnewnumb = 1001
			Else
				xnewnumb = xoldnumb + 1
			End If
			
			xstr1 = CStr(xnewnumb)
			gSourceToDest(oldGruppenNr) = xnewnumb
			
			xstr2 = xrecord
			' Only the first $(GRUPPENNR), compared as text, is filled.
			xrecord = Replace(xstr2, "$(GRUPPENNR)", xstr1, 1, 1, 1)
			
			Check_GruppeField = True
			Exit Function
			
		End If
		
		' The first row sizes gSourceToDest from max(GruppenNr), giving indices 0 to that maximum.
		If ColNo = 1 Then
			
            If RowNo = 1 Then

                xctrl = "quadalin.Gruppen"
                xdbfield = "min(GruppenNr)"
                xrecsel = ""
                Get_Result(xctrl, xdbfield, xrecsel, valid2)
                If valid2 Then Exit Function
                xdbfield = "max(GruppenNr)"
                xoldnumb = Get_Result(xctrl, xdbfield, xrecsel, valid2)
                If valid2 Then Exit Function
                ReDim gSourceToDest(xoldnumb)
            End If

            oldGruppenNr = 0
		End If
		
		Select Case ColName
			Case "GruppenNr"
				oldGruppenNr = valI(xrecord)
				xrecord = "$(GRUPPENNR)"
			Case "GP_S4"
				' GP_S4 and GP_I4 are cleared and allowed to be null. The MandantNr column gets
				' the target Mandant directly, with no placeholder.
				xrecord = ""
				NullOk = True
			Case "GP_I4"
				xrecord = ""
				NullOk = True
			Case "GP_C4"
				NullOk = xrecord = ""
			Case "MandantNr"
				xrecord = CStr(MandantNr)
		End Select
		
	End Function
	
	''' <summary>
	''' Rewrites group, device and time zone numbers through the mapping arrays and sets MandantNr
	''' to the target. For Mandant 0, numbers stay as they are and MandantNr becomes 1.
	''' </summary>
	Public Sub Check_DeviceGpZuordnungField(ByVal MandantNr As Integer, ByVal ColName As String, ByRef xrecord As String)
		Dim xoldnumb As Integer
		
		If MandantNr = 0 Then
			Select Case ColName
				Case "MandantNr"
					xrecord = "1"
					Exit Sub
			End Select
		Else
			Select Case ColName
				Case "GruppenNr"
					xoldnumb = valI(xrecord)
					xrecord = CStr(gSourceToDest(xoldnumb))
					
                Case "DeviceNr"
                    xoldnumb = valI(xrecord)
                    xrecord = CStr(dSourceToDest(xoldnumb))
                    Exit Sub

                Case "ZeitzonenNr"
                    xoldnumb = valI(xrecord)
                    xrecord = CStr(zSourceToDest(xoldnumb))
                    Exit Sub

                Case "MandantNr"
                    xrecord = CStr(MandantNr)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Returns in xDeviceNr the DeviceNr of the FF device whose serial is built from the given
    ''' device number. When none exists, it first creates that FF device and a Device_Zuordnung row
    ''' with it as HandheldNr. Nothing here commits.
    ''' </summary>
    Public Function Build_AreaDeviceGpZuordnung(ByRef xDeviceNr As String, ByVal xMandantNr As String) As Boolean

        Dim xnewFSNr As String
        Dim xnewFNumb As Integer
        Dim xmaxFNumb As Integer
        Dim xSQL As String
        Dim XSQLr As Integer
        Dim dbtable As String
        Dim dbfield As String
        Dim tabl As String
        Dim recordx As String
        Dim xdeveibreib As String
        Dim recsel As String
        Dim valid, validx As Boolean

        ' Prefixes StringS("0", 8) and keeps the rightmost eight characters as the FF serial.
        xnewFSNr = Right(StringS("0", 8) + xDeviceNr, 8)

        'testen ob eine FF dev schon da ist
        dbtable = "quadalin.Devices"
        dbfield = "DeviceNr"
        recsel = "where DeviceTyp='FF' and DeviceSerienNr='" & xnewFSNr & "'"
        xnewFNumb = Get_Result(dbtable, dbfield, recsel, valid)
        If valid = True Then Exit Function
        ' With no matching FF device, the number is chosen as in Check_DeviceField: max(DeviceNr)
        ' plus 1, with 10001 as the lowest.
        If xnewFNumb <= 0 Then
            'max device nr finden
            dbfield = "max(DeviceNr)"
            recsel = ""
            xmaxFNumb = Get_Result(dbtable, dbfield, recsel, valid)
            If valid = True Then Exit Function
            If xmaxFNumb < 10000 Then
                xnewFNumb = 10001
            Else
                xnewFNumb = xmaxFNumb + 1
            End If

            dbfield = "Beschreibung"
            recsel = "where DeviceNr=" & xDeviceNr
            ' The new FF device copies the description of the device it belongs to.
            xdeveibreib = Get_Field(dbtable, dbfield, recsel, valid)
            If valid = True Then Exit Function

            'create a new device
            tabl = "DeviceNr,DeviceTyp,DeviceSerienNr,TCP_HostPort,Beschreibung,LineNr,Max_Transponder,FTagKalenderNr," & _
            "DX_S1,DX_S2,Status,ZE_Buchung,SP_EreigLogs,SP_Ereignis,LetzteAenderung_am,LetzteAenderung_von,MandantNr"

            ' String fields are quoted, with single quotes in the description doubled; now(*) and
            ' 'ADM' fill the change date and changer columns.
            recordx = CStr(xnewFNumb) & ",'FF','" & xnewFSNr & "',0,'" & Replace(xdeveibreib, "'", "''") & "'," & _
            "0,0,0,0,0,0,0,'" & StringS("0", 16) & "','" & StringS("0", 256) & "',now(*),'ADM'," & xMandantNr

            xSQL = "EXECUTE IMMEDIATE insert into " & dbtable
            xSQL = xSQL & " (" & tabl & ") values (" & recordx & ")"

            If SendWsqlExec(xSQL, XSQLr, 0, validx) = False Then
                Exit Function
            End If

            tabl = "HandheldNr,DeviceNr,LetzteAenderung_am,LetzteAenderung_von"
            ' Links the FF device as HandheldNr to the original DeviceNr.
            recordx = CStr(xnewFNumb) & "," & xDeviceNr & ",now(*),'ADM'"
            dbtable = "quadalin.Device_Zuordnung"
            xSQL = "EXECUTE IMMEDIATE insert into " & dbtable
            xSQL = xSQL & " (" & tabl & ") values (" & recordx & ")"

            If SendWsqlExec(xSQL, XSQLr, 0, validx) = False Then
                Exit Function
            End If

        End If
        ' Whether found or created, the caller's variable now holds the FF device number.
        xDeviceNr = CStr(xnewFNumb)

        Build_AreaDeviceGpZuordnung = True

    End Function

    ''' <summary>
    ''' Stamm counterpart of Check_DeviceField. Column calls remember type, serial and name and
    ''' leave placeholders for StammNr and MandantNr. The ColNo = -1 call either reuses a
    ''' destination Stamm with the same TransponderTyp and TransponderSNr or assigns max(StammNr)
    ''' plus 1, at least 100001, and records the choice in sSourceToDest.
    ''' </summary>
    Public Function Check_StammField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal MandantNr As Integer, ByVal ColName As String, ByRef NullOk As Boolean, ByRef xrecord As String, ByRef NewStammNr As String) As Boolean
        Static transptype, serienr, stammname As String
        Static oldStammNr As Integer
        Dim xstr1, xstr2, xcmd As String
        Dim nextstammnr, stammnr, returncode As Integer
        Dim xctrl, xdbfield, xrecsel As String
        Dim valid, valid2, mResult As Boolean


        NewStammNr = ""

        ' For Mandant 0, only MandantNr is set to 0 and numbers stay.
        If MandantNr = 0 Then
            If ColNo = -1 Then
                Check_StammField = True
                Exit Function
            End If

            Select Case ColName
                Case "MandantNr"
                    xrecord = "0"
            End Select

            Check_StammField = True
            Exit Function
        End If

        If ColNo = -1 Then

            xctrl = "quadalin.Stamms"
            xdbfield = "max(StammNr)"
            xrecsel = ""
            nextstammnr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
            If valid2 = True Then Exit Function
            If nextstammnr < 100000 Then
                nextstammnr = 100001
            Else
                nextstammnr = nextstammnr + 1
            End If

            xdbfield = "StammNr"
            xrecsel = "where TransponderTyp='" & Replace(transptype, "'", "''") & "' and TransponderSNr='" & Replace(serienr, "'", "''") & "'"
            stammnr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
            If valid2 = True Then Exit Function

            ' No transponder type is exempt; any match gets the same question, where Yes leaves
            ' with False.
            If stammnr > 0 Then
                'es gibt die NumbStamm schon! (control 166)
                xstr2 = transptype & "." & serienr & " - "
                xstr2 = xstr2 & lg(74) & ": " & oldStammNr
                xstr2 = xstr2 & " (" & stammname & ")"

                xstr1 = using1S(lg(75), xstr2)
                Call WriteLogfile(xstr1, True)
                If MsgBox(xstr1 & vbCrLf & lg(38), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                    Exit Function
                End If
                NewStammNr = CStr(stammnr)
                sSourceToDest(oldStammNr) = stammnr

                xdbfield = "MandantNr"
                xrecsel = "where StammNr=" & NewStammNr
                xstr1 = Get_Field(xctrl, xdbfield, xrecsel, valid2)
                If valid2 = True Then Exit Function
                ' A reused Stamm of another Mandant is set to Mandant 0, and with OPT_HAENDLER its
                ' former Mandant is written to MandantenStamm.
                If xstr1 = "0" Then

                    mResult = True
                Else
                    xstr2 = "MandantNr=0"
                    xcmd = "EXECUTE IMMEDIATE update quadalin.Stamms set " & xstr2
                    xrecsel = "where StammNr=" & NewStammNr
                    mResult = SendWsqlExec(xcmd & " " & xrecsel, returncode, 0, valid)
                    If mResult = True Then
                        If OPT_HAENDLER = True Then
                            xstr2 = NewStammNr & "," & xstr1
                            mResult = SendWsqlExec("EXECUTE IMMEDIATE insert into quadalin.MandantenStamm" & " values (" & xstr2 & ")", returncode, IGNORE_PRIMARYKEY_ERROR, valid)
                        End If
                    End If
                End If

                If mResult = True Then
                    If OPT_HAENDLER = True Then
                        xstr2 = NewStammNr & "," & CStr(MandantNr)
                        mResult = SendWsqlExec("EXECUTE IMMEDIATE insert into quadalin.MandantenStamm" & " values (" & xstr2 & ")", returncode, IGNORE_PRIMARYKEY_ERROR, valid)
                    End If
                End If
                NullOk = True
                ' As in Check_DeviceField, this only makes the MandantNr placeholder become 0.
                MandantNr = 0

            Else
                NewStammNr = CStr(nextstammnr)
                sSourceToDest(oldStammNr) = nextstammnr
                mResult = True
            End If

            xstr2 = xrecord
            xrecord = Replace(xstr2, "$(STAMMNR)", NewStammNr, 1, 1, 1)

            xstr2 = xrecord
            xrecord = Replace(xstr2, "$(MANDANTNR)", CStr(MandantNr), 1, 1, 1)

            Check_StammField = mResult
            Exit Function

        End If

        ' The first row sizes sSourceToDest from max(StammNr).
        If ColNo = 1 Then

            If RowNo = 1 Then

                xctrl = "quadalin.Stamms"
                xdbfield = "min(StammNr)"
                xrecsel = ""
                Get_Result(xctrl, xdbfield, xrecsel, valid2)
                If valid2 = True Then Exit Function
                xdbfield = "max(StammNr)"
                nextstammnr = Get_Result(xctrl, xdbfield, xrecsel, valid2)
                If valid2 = True Then Exit Function
                ReDim sSourceToDest(nextstammnr)
            End If

            transptype = ""
            serienr = ""
            stammname = ""
            oldStammNr = 0
        End If

        Select Case ColName
            Case "StammNr"
                oldStammNr = valI(xrecord)
                xrecord = "$(STAMMNR)"
            Case "TransponderTyp"
                transptype = xrecord
            Case "TransponderSNr"
                serienr = xrecord

            Case "KartenNr"
                NullOk = xrecord = ""

            Case "Name"
                stammname = xrecord

            Case "Vorname"
                ' An empty Vorname returns at once without touching stammname, so the remembered
                ' name gets no trailing comma.
                If xrecord = "" Then Exit Function
                ' Example: Name 'A' and Vorname 'B' give 'A, B' for the reuse message.
                stammname = stammname & ", " & xrecord

            Case "MandantNr"
                xrecord = "$(MANDANTNR)"
        End Select

    End Function

    ''' <summary>
    ''' Rewrites StammNr, DeviceNr and ZeitzonenNr through their mapping arrays; other columns pass
    ''' through.
    ''' </summary>
    Public Sub Check_DeviceRechteField(ByVal ColName As String, ByRef xrecord As String)
        Dim numb As Integer
        Select Case ColName
            Case "StammNr"
                numb = valI(xrecord)
                xrecord = CStr(sSourceToDest(numb))
                Exit Sub
            Case "DeviceNr"
                numb = valI(xrecord)
                xrecord = CStr(dSourceToDest(numb))

            Case "ZeitzonenNr"
                numb = valI(xrecord)
                xrecord = CStr(zSourceToDest(numb))
        End Select
    End Sub

    ''' <summary>
    ''' Only StammNr is rewritten, through sSourceToDest.
    ''' </summary>
    Public Sub Check_StammPicDataField(ByVal ColName As String, ByRef xrecord As String)
        Dim numb As Integer

        Select Case ColName
            Case "StammNr"
                numb = valI(xrecord)
                xrecord = CStr(sSourceToDest(numb))
        End Select
    End Sub

    ''' <summary>
    ''' Rewrites StammNr and GruppenNr through their mapping arrays and sets MandantNr to the
    ''' target. For Mandant 0, only MandantNr changes, to 1.
    ''' </summary>
    Public Sub Check_GruppenZuordnungField(ByVal MandantNr As Integer, ByVal ColName As String, ByRef xrecord As String)
        Dim xoldnumb As Integer
        
        If MandantNr = 0 Then
            Select Case ColName
                Case "MandantNr"
                    xrecord = "1"
                    Exit Sub
            End Select
        Else
            Select Case ColName
                Case "StammNr"
                    xoldnumb = valI(xrecord)
                    xrecord = CStr(sSourceToDest(xoldnumb))

                Case "GruppenNr"
                    xoldnumb = valI(xrecord)
                    xrecord = CStr(gSourceToDest(xoldnumb))

                Case "MandantNr"
                    xrecord = CStr(MandantNr)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Time zone counterpart of the other Check_ functions, working on numbers 1 to 32 whatever the
    ''' Mandant. The ColNo = -1 call keeps the source ZeitzonenNr when it is free in the
    ''' destination. Otherwise it moves the zone to the lowest free number from 1 to 31 with a
    ''' message, and clears DoInsert when it has to fall back to 32.
    ''' </summary>
    Public Function Check_ZeitzoneField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal ColName As String, ByRef DoInsert As Boolean, ByRef xrecord As String) As Boolean
        Static xstr1 As String
        Static valZ As Integer
        Dim xstr2 As String
        Dim xctrl, xdbfield, xrecsel As String
        Dim xnewnumb, xoldnumb As Integer
        Dim valid2 As Boolean
        Dim xstr1X As String
        xstr1X = ""

        If ColNo = -1 Then

            xctrl = "quadalin.Zeitzonen"
            xdbfield = "ZeitzonenNr"
            ' Get_Result gives a positive number here only when the zone already exists.
            xrecsel = "where ZeitzonenNr=" & CStr(valZ)
            xnewnumb = Get_Result(xctrl, xdbfield, xrecsel, valid2)
            If valid2 = True Then Exit Function 'control 124

            If xnewnumb <= 0 Then
                xnewnumb = valZ
                xstr1X = CStr(xnewnumb)
                zSourceToDest(valZ) = xnewnumb
            Else
                ' Zone 32 is never moved: an existing 32 maps to itself and the row is not
                ' inserted.
                If valZ = 32 Then
                    xnewnumb = valZ
                    xstr1X = CStr(xnewnumb)
                    zSourceToDest(valZ) = xnewnumb
                    DoInsert = False
                Else
                    ' Probes 1 to 31 one query at a time. Example: if source zone 5 is taken and 1
                    ' to 3 are taken but 4 is free, zone 5 maps to 4.
                    For xnewnumb = 1 To 31
                        xrecsel = "where ZeitzonenNr=" & CStr(xnewnumb)
                        xoldnumb = Get_Result(xctrl, xdbfield, xrecsel, valid2)
                        If valid2 = True Then Exit Function 'control 436

                        If xoldnumb <= 0 Then

                            xstr1X = using2I(lg(76), valZ, xnewnumb)
                            Call WriteLogfile(xstr1X, True)
                            MsgBox(xstr1X, MsgBoxStyle.Information)
                            xstr1X = CStr(xnewnumb)
                            zSourceToDest(valZ) = xnewnumb

                            Exit For
                        End If
                    Next
                    ' A full loop without Exit For leaves the counter at 32, which tells that no
                    ' number was free; the zone then maps to 32 and is not inserted.
                    If xnewnumb = 32 Then
                        'no free time zone number - this is a fatal error
                        xstr1X = using2I(lg(76), valZ, xnewnumb)
                        xstr1X = xstr1X & vbCrLf & lg(77)
                        Call WriteLogfile(xstr1X, True)
                        MsgBox(xstr1X, MsgBoxStyle.Exclamation)
                        xstr1X = CStr(xnewnumb)
                        zSourceToDest(valZ) = xnewnumb
                        DoInsert = False
                    End If
                End If
            End If

            xstr2 = xrecord
            ' CompareMethod.Text matches the placeholder regardless of case; only the first one is
            ' replaced.
            xrecord = Replace(xstr2, "$(ZEITZONENNR)", xstr1X, 1, 1, Microsoft.VisualBasic.CompareMethod.Text)

            Check_ZeitzoneField = True
            Exit Function

        End If

        If ColNo = 1 Then
            ' Indices 0 to 32 cover every zone number this function can produce.
            If RowNo = 1 Then ReDim zSourceToDest(32)

            xstr1 = ""
            valZ = 0
        End If

        Select Case ColName
            Case "ZeitzonenNr"
                valZ = valI(xrecord)
                xrecord = "$(ZEITZONENNR)"
            Case "Beschreibung"
                xstr1 = xrecord
            Case "MandantNr"
                ' Time zones always get MandantNr 0.
                xrecord = "0"
        End Select

    End Function

    ''' <summary>
    ''' Tells whether a table takes part for Mandant MandantNrX. Devices, Gruppen, Stamms,
    ''' Zeitzonen, Device_GpZuordnung, Device_Rechte, Device_Zuordnung, Gruppen_Zuordnung,
    ''' Stamm_PicData and Stamm_Typen always do. History, SPS, Stamm_Blacklist and X-suffixed tables
    ''' take part only for Mandant 0. Every other name, listed or not, returns the default False;
    ''' for example, Device_History gives True for 0 and False for 3.
    ''' </summary>
    Public Function Check_Table(ByVal xtable As String, ByVal MandantNrX As Integer) As Boolean

        Dim xmarker As Integer

        ' xmarker is 1 only for Mandant 0, so tables compared against it are taken only then.
        If MandantNrX = 0 Then
            xmarker = 1
        End If

        Select Case xtable

            Case "Aufenthalt"
            Case "DeviceNrX"
                Check_Table = xmarker = 1
            Case "Devices"
                Check_Table = True
            Case "Device_GpZuordnung"
                Check_Table = True
            Case "Device_History"
                Check_Table = xmarker = 1
            Case "Device_OtherData"
            Case "Device_Rechte"
                Check_Table = True
            Case "Device_Typen"
            Case "Device_Zuordnung"
                Check_Table = True
            Case "ELS_Config"
            Case "ELS_VarConfig"
            Case "Ereignisse"
            Case "Ereignis_Infos"
            Case "Ereignis_Info_Devices"
            Case "Ereignis_LockNr"
            Case "Ereignis_Logs"
            Case "Ereignis_Nummern"
            Case "Feiertage"
            Case "Ferientage"
            Case "FTagKalender"
            Case "Gruppen"
                Check_Table = True
            Case "GruppenNrX"
                Check_Table = xmarker = 1
            Case "Gruppen_Zuordnung"
                Check_Table = True
            Case "HandheldCmd"
            Case "HandheldStamm"
            Case "IO_Device_InputDesc"
            Case "IO_Device_OutputDesc"
            Case "IO_Device_Zuordnung"
            Case "IO_ZE_Device_Zuordnung"
            Case "Journal"
            Case "Lines"
            Case "Mandanten"
            Case "MandantenDevice"
            Case "MandantenStamm"

            Case "MFS_SPS_Zuordnung"
                Check_Table = xmarker = 1
            Case "OEM_SPS_Zuordnung"
                Check_Table = xmarker = 1
            Case "ACM_SPS_Zuordnung"
                Check_Table = xmarker = 1

            Case "OnlineCmd"
            Case "OnlineCmd_Failed"
            Case "OnlineStat"
            Case "Raumzonen"
            Case "Sommerzeit"


            Case "SPS_Config"
                Check_Table = xmarker = 1
            Case "SPS_Config_OEM"
                Check_Table = xmarker = 1
            Case "SPS_Config_ACM"
                Check_Table = xmarker = 1


            Case "StammNrX"
                Check_Table = xmarker = 1
            Case "Stamms"
                Check_Table = True
            Case "Stamm_History"
                Check_Table = xmarker = 1
            Case "Stamm_OtherData"
            Case "Stamm_PicData"
                Check_Table = True
            Case "Stamm_Typen"
                Check_Table = True
            Case "Transponder_Typen"
            Case "Users"
            Case "Zeitzonen"
                Check_Table = True
            Case "ZE_Buchungen"
            Case "ZE_TransferDaten"

            Case "Stamm_GueltigX"
                Check_Table = xmarker = 1
            Case "StammIndexNrX"
                Check_Table = xmarker = 1
            Case "Stamm_Blacklist"
                Check_Table = xmarker = 1

        End Select

    End Function

End Module
