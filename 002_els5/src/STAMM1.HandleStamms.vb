Option Strict Off
Option Explicit On

Partial Module STAMM1

#Region "* * * Stamm:  Typen & Anzahl Items,  Auswahl, LastIdx, StammNr-List"

	'selectF.ListView:  use ListItem.Name for tStammNr, text for Name
	
#End Region

	Public Sub Get_TTyp_Undefiniert(ByVal tTyp2 As String, ByVal tSNrX As String, ByVal KartenBez As String)

		Dim i2, nrows, nfields, idx As Integer
		Dim ok, matches As Boolean
		Dim sstr(,) As String
		Dim sline, sfields, stables, swhere, sorder, StammNr, cid As String
		Dim xname As String
		Dim NofInfoFlds, iImgIdx As Integer

		xname = ""
		cid = using2S("<#.#>", tTyp2, tSNrX)
        With selectF
            If (tTyp2 = TTYP_BUTLER) Then
                selectF.Text = using1S(LG(1249), Format2(cid, KartenBez))
                iImgIdx = SEL_ICON_TRSP_BUTLER
            Else
                selectF.Text = using1S(LG(551), Format2(cid, KartenBez))
                Select Case tTyp2
                    Case "00"
                        iImgIdx = SEL_ICON_TRSP_HITAG_2
                    Case "01"
                        iImgIdx = SEL_ICON_TRSP_HITAG_1
                    Case "02"
                        iImgIdx = SEL_ICON_TRSP_DEISTER
                    Case "03"
                        iImgIdx = SEL_ICON_TRSP_DEISTER_2
                    Case TTYP_HITAG_S
                        iImgIdx = SEL_ICON_TRSP_HITAG_S
                    Case TTYP_EM_1
                        iImgIdx = SEL_ICON_TRSP_EM_1
                    Case TTYP_EM_2
                        iImgIdx = SEL_ICON_TRSP_EM_2    'EM
                    Case TTYP_MIFARE_C
                        iImgIdx = SEL_ICON_TRSP_DEISTER
                    Case TTYP_MIFARE_D
                        iImgIdx = SEL_ICON_TRSP_DEISTER_2
                    Case Else
                        iImgIdx = SEL_ICON_TRSP_HITAG
                End Select
            End If

            .lblSelect.Text = ""
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add("", .lvSelect.Width - 23, HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
        End With

		StammNr = "S-000-00-000000"

        For i2 = 0 To 4
            With els5F
                If .mStamm_Typen(i2).Enabled Then
                    If (USER1.ZUGRIFFSRECHT(N_TTYP_BUTLER + i2) And ACCESS_INSERT) > 0 Then
                        sfields = Space(16) & using1S(LG(552), xFeld(i2, 4))
                        StammNr = using2S("S-#-#-000000", str0(mandant.MandantNr, 3), str0(i2, 2))

                        selectF.lvSelect.ListItems.Add(StammNr, sfields, SEL_ICON_NEW)

                        xname = AddByComma(xname, "'" & str0(i2, 2) & "'")
                        NofInfoFlds = NofInfoFlds + 1
                    End If
                End If
            End With
        Next i2

		stables = "quadalin.VStamms"
        swhere = using1S("where TransponderTyp='#'", TTYP_UNDEFINIERT)
		nrows = Get_Count(stables, swhere, 0, ok)

		If Not ok Then
			If (nrows > 0) And (NofInfoFlds > 0) Then
				selectF.lblSelect.Text = LG(553) 'Recherche: 
				
				Dim NofFields As Integer = N_TTYP_BUTLER
				ReDim sstr(nrows, NofFields)
				
				sfields = "StammNr,StammTyp,ST_Beschreibung,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,MandantNr"

                swhere = swhere & " and StammTyp in (" & xname & ")"
                sorder = "order by StammNr"
				CheckMandant = True
                If Not ReadXRowsXFields(stables, sfields, swhere, sorder, NofFields, nrows, sstr, 100, idx, matches, 0, 0) Then
					sstr = Nothing
					Exit Sub
				End If
				
				For i2 = 1 To idx
					StammNr = using2S("S-#-#-", str0S(sstr(i2, N_TTYP_BUTLER), 3), sstr(i2, 2)) ' *** sorgt für direkten aufruf
					StammNr = StammNr & sstr(i2, 1)
					
					sline = NameVorname(sstr(i2, 5), sstr(i2, 6)) & ", " & sstr(i2, 1)
					
					If (NofInfoFlds > 1) Then sline = sline & ", " & RemoveShortCut(sstr(i2, 3))
					
					If sstr(i2, 4) = "" Then
						sline = sline & ", " & sstr(i2, 4) 'Karte#
					Else
                        sline = sline & ", " & karte & ": " & sstr(i2, 4) 'Karte: #
					End If
					
                    For nfields = 7 To 9
                        sline = sline & ", " & sstr(i2, nfields)
                    Next nfields

                    selectF.lvSelect.ListItems.Add(StammNr, sline, iImgIdx)
                Next i2
				
				sstr = Nothing
				
			End If
			
			selectF.HelpContextID = 10008
			selectF.ShowDialog()
			DoEvents(False)
			
		End If
		
	End Sub

    Private Function Get_Stamm_CSVInfo(ByVal StammTypNrX As Integer, ByVal StammNr As Integer, _
                                        ByRef DbError As Boolean) As String
        Dim cinfo As String
        Dim sline, sfields, stables, swhere As String
        Dim nfields, nrecs, idx, i2, i1 As Integer
        Dim matches As Boolean
        Dim sstr As String(,)

        If StammTypNrX = -1 Then StammTypNrX = 0

        If (StammNr = 0) Then
            '*** Tabellen-Kopfzeile:
            sline = AddChr34(LG(3)) & ";" & AddChr34(LG(509)) & ";" & AddChr34(karte) & ";"
            sline = sline & AddChr34(xFeld(StammTypNrX, 1)) & ";" & AddChr34(xFeld(StammTypNrX, 2)) & ";" & AddChr34(xFeld(StammTypNrX, 3)) & ";"
            sline = sline & AddChr34(LG(550))

            cinfo = sline
        Else
            '*** Stamm-Info: StammNr
            nfields = 8
            nrecs = 1
            stables = "quadalin.Stamms"
            sfields = "Name,Vorname,KartenNr,Feld1,Feld2,Feld3,TransponderSNr,TransponderTyp"
            swhere = WhereStammNr(StammNr)
            ReDim sstr(nrecs, nfields)
            For i1 = 0 To nrecs
                For i2 = 0 To nfields
                    sstr(i1, i2) = ""
                Next i2
            Next i1
            If Not ReadXRowsXFields(stables, sfields, swhere, "", nfields, nrecs, sstr, 0, idx, matches, 0, 0) Then
                DbError = True
                cinfo = ""
            Else
                If (sstr(1, 8) = TTYP_UNDEFINIERT) Then sstr(1, 7) = ""

                sline = AddChr34(sstr(1, 1)) 'Name
                For i1 = 2 To nfields - 1
                    sline = sline & ";" & AddChr34(sstr(1, i1))
                Next i1
                cinfo = sline
            End If
        End If

        Return cinfo
    End Function

    Private Sub PrintCSV(ByVal StammTypNrX As Integer)
        Dim iDateiNr As Integer
        Dim matches As Boolean
        Dim cHelp, cCsv_Mime, csv_pathfilename, csv_path, cEintrag, cRptTitle1 As String
        Dim i As Integer
        Dim StammNr As Integer
        Dim item1 As ListViewItem

        cHelp = " (*.csv)"
        cCsv_Mime = LG(1508) & cHelp 'CSV-Datei

        With els5F
            .cDlg1Save.Title = cCsv_Mime & " ..."
            cHelp = "# (*.csv)|*.csv|# (*.*)|*.*"
            .cDlg1Save.Filter = using2S(cHelp, LG(1509), LG(345))
            .cDlg1Save.FilterIndex = 1
            .cDlg1Save.DefaultExt = "csv"

            .cDlg1Save.CheckPathExists = True
            .cDlg1Save.CheckFileExists = False
            .cDlg1Save.OverwritePrompt = True
            .cDlg1Save.RestoreDirectory = False

            .cDlg1Save.FileName = ""
            csv_path = GetSetting(AppTitle, "Settings", "CSV_Directory", AppDir0)
            .cDlg1Save.InitialDirectory = csv_path

            Dim dlgResult As Windows.Forms.DialogResult = .cDlg1Save.ShowDialog()
            DoEvents(False)
            If dlgResult <> Windows.Forms.DialogResult.OK Then Exit Sub
            csv_pathfilename = .cDlg1Save.FileName
        End With

        csv_path = Extract_Pathname(csv_pathfilename)

        If csv_path <> "" Then SaveSetting(AppTitle, "Settings", "CSV_Directory", csv_path)
        ChDrive(AppDir0)
        ChDir(AppDir0)

        On Error GoTo PrintCSV_Error

        '
        ' Open a file for output.
        '

        iDateiNr = FreeFile()
        FileOpen(iDateiNr, csv_pathfilename, OpenMode.Output, OpenAccess.Write, OpenShare.Default, -1)

        '
        ' Print the Stamm-Info:
        '
        cEintrag = Get_Stamm_CSVInfo(StammTypNrX, 0, matches)
        If matches Then
            GoTo PrintCSV_Exit
        Else

            ' Print Title/Header:
            PrintLine(iDateiNr, cEintrag)

            'print selected Stamms:
            With els5F
                For i = 0 To .lv1.SelectCount - 1
                    item1 = .lv1.SelectedItems(i)
                    StammNr = valI(tvlv_SplitX(item1.Name, 2), False)
                    cEintrag = Get_Stamm_CSVInfo(StammTypNrX, StammNr, matches)
                    If matches Then Exit For
                    If (cEintrag <> "") Then PrintLine(iDateiNr, cEintrag)
                Next i
            End With

            FileClose(iDateiNr)
            iDateiNr = 0

            cRptTitle1 = LG(1508) & ": " & els5F.lv2.SelectedItemsString(2, ",")
            cHelp = using1S(LG(1510), csv_pathfilename) 'CSV-Export: Datei "#" erstellt.
            MsgBox1(cHelp, MsgBoxStyle.Information, cRptTitle1)
        End If

PrintCSV_Exit:
        If iDateiNr > 0 Then
            On Error Resume Next
            FileClose(iDateiNr)
            On Error GoTo 0
        End If

        Exit Sub

PrintCSV_Error:

        Display_ErrMsg(Err(), "STAMM1", "PrintCSV", csv_pathfilename, False)
        Resume PrintCSV_Exit
    End Sub


    Public Function Handle_Stamms(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv, _
                    ByVal IdxMode As Integer, ByVal StammTypNrX As Integer, _
                    ByVal IsDropAction As Boolean) As Boolean

        Dim StammTyp, cRouteIdX As String
        Dim item2 As ListViewItem
        Dim StammNr, i1, i2 As Integer
        Dim tX As Boolean
        Dim ok As Boolean = True

        cRouteIdX = ""

        Select Case IdxMode
            Case 0 'Insert
                If StammTypNrX = -1 Then
                    Select_StammTyp(StammTypNrX, cRouteIdX)
                    If StammTypNrX = -1 Then GoTo Handle_Stamms_Exit
                End If
                If Not Check_Access(N_TTYP_BUTLER + StammTypNrX, ACCESS_INSERT) Then GoTo Handle_Stamms_Exit
                Insert_Stamm(StammTypNrX)

            Case 1 'Edit
                If StammTypNrX <> -1 Then
                    If Not Check_Access(N_TTYP_BUTLER + StammTypNrX, ACCESS_SELECT) Then GoTo Handle_Stamms_Exit
                End If
                Select Case SelectedKey
                    Case ""
                        BeepZ()
                    Case "multiselect" 'multi selection
                        optionstammF.Tag = CStr(StammTypNrX)
                        optionstammF.ShowDialog()
                        DoEvents(False)
                        optionstammF.Unload()
                    Case Else
                        StammNr = valI(Mid$(SelectedKey, 6), False)
                        If StammTypNrX = -1 Then
                            StammTyp = Get_Field("quadalin.Stamms", "StammTyp", "where StammNr=" & CStr(StammNr), tX, False)
                            If tX Then GoTo Handle_Stamms_Exit
                        Else
                            StammTyp = str0(StammTypNrX, 2)
                        End If
                        Edit_Stamm(StammNr, StammTyp, False)
                        ' The edited person's row shows what the form stored.
                        Refresh_Stamm_lv12(Nothing, lv2.SelectedItem, StammNr, False)
                End Select

            Case 2 'lstItem = StammNr
                Select Case SelectedKey
                    Case "" '1 item requested
                        BeepZ()
                        GoTo Handle_Stamms_Exit

                    Case "multiselect" 'multi selection
                        lstItemCount = lv2.SelectCount

                    Case Else
                        lstItemCount = 1
                End Select

                lstItemIndex = StammTypNrX
                With els5F
                    .mEditX_Enabled(.mEdit_EditMode_Paste) = False
                    .tbToolBar.Items(N_TTYP_HITAG_S).Enabled = False
                End With

                ReDim lstItemStammNr(lstItemCount)
                i2 = 0
                For i1 = 0 To lv2.SelectCount - 1
                    item2 = lv2.SelectedItems(i1)
                    incrI(i2, 1)
                    If i2 > lstItemCount Then Exit For
                    lstItemStammNr(i2) = valI(Mid$(item2.Name, 6), False)
                Next i1
                item2 = Nothing

            Case 4  'change StammTyp
                ok = Change_StammTyp(lv1, lv2, StammTypNrX, IsDropAction)
                ReDim lstItemStammNr(0)
                lstItemCount = 0
                With els5F
                    .mEditX_Enabled(.mEdit_EditMode_Paste) = False
                    .tbToolBar.Items(N_TTYP_HITAG_S).Enabled = False
                End With

            Case 5 'Delete
                If StammTypNrX <> -1 Then
                    If Not Check_Access(N_TTYP_BUTLER + StammTypNrX, ACCESS_DELETE) Then GoTo Handle_Stamms_Exit
                End If
                Delete_Stamms_lv(lv1, lv2)


            Case 6 'lv2= Show Stamms
                If StammTypNrX = -1 Then
                    BeepZ()
                    GoTo Handle_Stamms_Exit
                End If
                Get_Stamms_lv12(lv1, lv2, StammTypNrX, True)
                els5F.EnableCutAndPaste(StammTypNrX)
                With els5F
                    If .mEditX_Visible(.mEdit_EditMode_Paste) Then
                        If Not (lstItemCount > 0 And Not lstItemIndex = StammTypNrX) Then
                            .mEditX_Enabled(.mEdit_EditMode_Paste) = False
                            .tbToolBar.Items(N_TTYP_HITAG_S).Enabled = False
                        End If
                        For i2 = 0 To 4
                            .mStamm_Typen(i2).Checked = (StammTypNrX = i2)
                        Next i2
                    End If
                End With

            Case 8
                printform01F.ShowDialog()
                DoEvents(False)
                printform01F.Unload()

            Case 14 'vcsv
                PrintCSV(StammTypNrX)

        End Select

        If searchstammF_loaded Then searchstammF.ClearFoundList()

        Handle_Stamms = ok

Handle_Stamms_Exit:

    End Function


	' Führt als Stamm's Begleit-Personen den LG-Vermerk, wenn noch nicht da, mit dem letzten Aufenthalt zusammen.
	' So kann nachvollzogen werden, ob eine Begleit-Person zusammen "gereist" ist mit einer Erwachsenen-Person, etc.
    Public Function Insert_Aufenthalt(ByVal StammNr As Integer, ByVal erDatum As String, _
            ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal DeviceSNr As String, _
            ByVal LeserNr As String, ByVal DeviceDesc As String, _
            ByVal rzone As Integer, ByVal rzdesc As String, ByVal xName As String, _
            ByVal tTyp2Hk As String, ByVal tSNrXHk As String, ByVal KartenNr As String, _
            ByVal DoCommit As Boolean) As Boolean

        Dim ok, matches As Boolean
        xName = Replace(xName, "'", "")
        DeviceTyp = Replace(DeviceTyp, "'", "''")
        DeviceSNr = Replace(DeviceSNr, "'", "''")
        DeviceDesc = Replace(DeviceDesc, "'", "''")
        Dim vname As String
        If Len(xName) > 60 Then
            vname = AddHk(StringMaxChars(xName, 60)) 'matches truncated vname with Stamms.Array-Val.
        Else
            vname = AddHk(xName)
        End If
        Dim sdata, sstatement, sfields As String

        '*** sdata đ Liste für einzufügende Werte
        sdata = StammNr & ","
        sdata = sdata & Convert_DateTime(erDatum) & ","
        sdata = sdata & DeviceNr & ",'"
        sdata = sdata & DeviceTyp & "','"
        sdata = sdata & DeviceSNr & "',"
        sdata = sdata & EncloseOrNull(LeserNr) & ",'"
        sdata = sdata & DeviceDesc & "',"
        sdata = sdata & rzone & ","
        sdata = sdata & EncloseOrNull(rzdesc) & ","
        sdata = sdata & vname & ","
        sdata = sdata & tTyp2Hk & ","
        sdata = sdata & tSNrXHk & ","
        sdata = sdata & EncloseOrNull(KartenNr)

        sfields = "quadalin.Aufenthalt"
        sstatement = using2S("insert into # values(#)", sfields, sdata)
        If SQL_ExecInsertStatement(TBL_AUFENTHALT, "", "", sstatement, -193, matches, "", -1, DoCommit) Then

            If matches Then
                '*** Duplicate: Update Aufenthalt
                sdata = "Datum=" & Convert_DateTime(erDatum) & ","
                sdata = sdata & "DeviceNr=" & DeviceNr & ","
                sdata = sdata & "DeviceTyp='" & DeviceTyp & "',"
                sdata = sdata & "DeviceSerienNr='" & DeviceSNr & "',"
                sdata = sdata & "LeserNr=" & EncloseOrNull(LeserNr) & ","
                sdata = sdata & "DV_Beschreibung='" & DeviceDesc & "',"
                Select Case rzone
                    Case 1, 2
                        sdata = sdata & "RaumzonenNr=" & rzone & ","
                        sdata = sdata & "RZ_Beschreibung='" & Replace(rzdesc, "'", "''") & "',"
                End Select
                sdata = sdata & "Name_Vorname=" & vname & ","
                sdata = sdata & "TransponderTyp=" & tTyp2Hk & ","
                sdata = sdata & "TransponderSNr=" & tSNrXHk & ","
                sdata = sdata & "KartenNr=" & EncloseOrNull(KartenNr)

                sstatement = using2S("update # set # ", sfields, sdata)
                sstatement = sstatement & "where StammNr=" & StammNr
                sstatement = sstatement & " and (Datum <= " & Convert_DateTime(erDatum)
                sstatement = sstatement & " or Datum > now(*))"
                If Not SQL_ExecUpdateStatement(TBL_AUFENTHALT, "", "", sstatement, 100, matches, "", -1, DoCommit) Then GoTo Insert_Aufenthalt_Exit
            End If
            ok = True
        End If

Insert_Aufenthalt_Exit:

        Insert_Aufenthalt = ok
    End Function

End Module
