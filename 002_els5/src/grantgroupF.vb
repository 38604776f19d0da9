' Assigns the selected list entries to the groups checked in lstGroups, or removes them, and
' grants or withdraws the matching device rights inside one database transaction. Shown fills the
' group list and only then enables the buttons. cmdOk_Click runs cmdOk_lv2X when cmdOk.Tag holds
' "Key_Stamms" and cmdOk_lv2 otherwise. Both routines end in a commit or a rollback, then report
' through Me.Tag ("ok" or "cancel"), cmdOk.Tag (the KeyVal change count) and cmdEsc.Tag (the skip
' count). MousePointer doubles as a busy flag that blocks both buttons while work runs, and
' UnloadMode tells FormClosing whether a close came from the user.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class grantgroupF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Records why the form is closing; FormClosing treats a close as a cancel only while this is
	''' ulUser, which Shown sets once the dialog is ready and which the OK, Esc and Unload paths
	''' replace before closing.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	''' <summary>
	''' Backing value for MousePointer; any nonzero value means a routine is busy and makes both
	''' button click handlers return at once.
	''' </summary>
	Private FormMousePtr As Integer
	
	''' <summary>
	''' Set on the first Load and cleared in Disposed; Unload does nothing unless it is set.
	''' </summary>
	Private FormLoaded As Boolean

	'UPGRADE_NOTE: Unload wurde aktualisiert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="21B40D4A-9E13-476D-9A4E-AE0D6D17E75C"'
	Public Sub Unload()
		If FormLoaded Then
			lstGroups.Items.Clear()
            ' Clearing cmdOk.Tag matters because it carries both the caller's mode flag and the
            ' result count; ulUnload keeps FormClosing from overwriting Me.Tag with "cancel".
            cmdOk.Tag = ""
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
    End Sub
	
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal value As Integer)
			FormMousePtr = value
			' Only the codes 0 (normal), 11 (wait) and 13 (app starting) map to cursors; any other
			' value raises run-time error 5 after FormMousePtr has already been stored.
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
    ''' Walks groups outermost: for each checked group it reads that group's devices, and for each
    ''' device it visits every selected entry of lv2, so each entry is handled once per device per
    ''' group. Returns True only after a successful commit, and False after a rollback, a failed
    ''' commit or when the checked groups hold no devices.
    ''' </summary>
    Private Function cmdOk_lv2X(ByVal lv2 As cyvilor.ctrl_lv, ByVal KeyOffset As Integer, ByVal RefreshStamm As Boolean) As Boolean
        '
        ' *******************************************************************
        ' * Funktion: Gruppen-Zuordnung - als HHT zuordnen, mehrere Kärtchen
        ' *
        ' * Parameters:
        ' *    lv2           ListView : Empfangsliste
        ' *    KeyOffset     Integer  : Offset ID
        ' *    RefreshStamm  Boolean  : Refresh Stammliste übernehmen
        ' *
        ' * Returnwert:
        ' *    Boolean       True: Ok
        ' *
        ' * Änderungen:
        ' *
        ' * 19.05.07
        '   AE des Gerätes aus Rechtetabelle heraussuchen
        ' *******************************************************************
        '
        Dim KeyVal As Integer
        ' Counts "FF" skips once per group, device row and entry, not once per entry.
        Dim SkipCnt As Integer
        Dim TransCnt As Integer
        Dim LastProcent As Integer
        Dim RecCnt As Integer
        Dim Anz As Integer
        '
        Dim GruppeZugeordnet As Boolean
        Dim ClearToAdd As Boolean
        Dim DbError As Boolean
        Dim Abgeschlossen As Boolean
        Dim AeAdded As Boolean
        Dim ZeituDeleted As Boolean
        Dim ZeituInserted As Boolean
        '
        Dim Data(,) As String
        '
        Dim UnSetGroup() As Boolean
        Dim AddTrans() As Boolean
        Dim HolderInGroup() As Boolean
        '
        Dim StammKeyHeader As String
        Dim Table As String
        Dim where As String
        Dim View As String
        Dim fields As String
        Dim StammKey As String
        '
        Dim StammNr, GrpNr, HhDeviceNr As Integer
        Dim TransMax, Procent As Integer
        Dim i, ii, iz As Integer
        Dim FieldCnt, MaxKey As Integer
        Dim ZzNr, DeviceMandantNr As Integer
        '
        Dim CanDeleteOk As Boolean
        ' True when the first option is checked, meaning add groups and rights; False means remove
        ' them.
        Dim DeviceAdd As Boolean = opt1(0).Checked
        Dim StammGueltig As Boolean

        Table = "quadalin.Gruppen_Zuordnung"
        StammKeyHeader = "StammNr"
        If ELS_5.BEREICHGRUPPEN Then
            View = "quadalin.VDevice_BE_GpZuordnung"
        Else
            View = "quadalin.VDevice_GpZuordnung"
        End If
        fields = "DeviceNr,ZeitzonenNr,Device_MandantNr"
        FieldCnt = 3
        ' MaxKey is the row count of quadalin.Devices and bounds how many device rows one group
        ' read may return; a count error falls straight through to fatal_error and rolls back.
        MaxKey = ELS_5.Get_Count("quadalin.Devices", "", 0, DbError)
        If Not DbError Then
            lblInfo.Text = USINGX.using1I("( # % )", LastProcent)
            lblInfo.Refresh()
            With lstGroups
                '// Anzahl der zugeordneten Geräte ermitteln
                For i = 0 To .Items.Count - 1
                    If .GetItemChecked(i) Then
                        GrpNr = VB6.Support.GetItemData(lstGroups, i)
                        where = "where GruppenNr=" & CStr(GrpNr)
                        iz = ELS_5.Get_Count(View, where, 0, DbError)
                        If DbError Then GoTo fatal_error
                        Anz = Anz + iz
                    End If
                Next
                ' With no devices in any checked group the routine leaves through end_fct,
                ' skipping both commit and rollback and returning False, so cmdOk_Click keeps the
                ' dialog open.
                If Anz = 0 Then
                    ELS5_FCT.MsgBox1(LG(928), MsgBoxStyle.Exclamation, "")
                    lstGroups.Focus()
                    GoTo end_fct
                End If
                ' One flag per selected entry, set when that entry's assignment or rights changed,
                ' so the refresh after the loops touches only those entries.
                ReDim UnSetGroup(lv2.SelectCount - 1)
                ReDim AddTrans(lv2.SelectCount - 1)
                ReDim HolderInGroup(lv2.SelectCount - 1)
                ' Example: 4 selected entries and checked groups holding 3 and 2 devices give Anz
                ' = 5 and TransMax = 20, so each processed entry-device pair moves the progress by
                ' 5 %.
                TransMax = lv2.SelectCount * Anz
                For i = 0 To .Items.Count - 1
                    If .GetItemChecked(i) Then
                        GrpNr = VB6.Support.GetItemData(lstGroups, i)
                        where = "where GruppenNr=" & CStr(GrpNr)
                        ' Data is redimensioned per group with rows 0..MaxKey and columns
                        ' 0..FieldCnt; the loop below reads rows 1..RecCnt and columns 1..3 in the
                        ' order given by fields.
                        ReDim Data(MaxKey, FieldCnt)
                        If Not ELS_5.ReadXRowsXFields(View, fields, where, "", FieldCnt, MaxKey, Data, 100, RecCnt, Abgeschlossen, 0, 0) Then
                            DbError = True
                            GoTo fatal_error
                        End If
                        ' Declared with an initializer inside the group loop, so it restarts at 0
                        ' for each group but sums transponder errors over all entries of that
                        ' group.
                        Dim TrspErrCnt As Integer = 0
                        For iz = 1 To RecCnt
                            HhDeviceNr = ELS5_FCT.valI(Data(iz, 1), False)
                            ZzNr = ELS5_FCT.valI(Data(iz, 2), False)
                            DeviceMandantNr = ELS5_FCT.valI(Data(iz, 3), False)
                            With lv2
                                For ii = 0 To .SelectCount - 1
                                    ' When adding, entries whose name has "FF" at positions 3-4
                                    ' are not assigned but still count toward progress and
                                    ' SkipCnt; when removing they are processed like any other
                                    ' entry.
                                    If Mid(.SelectedItems(ii).Name, 3, 2) = "FF" And DeviceAdd Then
                                        TransCnt = TransCnt + 1
                                        SkipCnt = SkipCnt + 1
                                    Else
                                        ' StammNr is the numeric tail of the item name from
                                        ' KeyOffset on, which is 6 for the els5F list as called
                                        ' from cmdOk_Click.
                                        StammNr = ELS5_FCT.valI(Mid(.SelectedItems(ii).Name, KeyOffset), False)
                                        StammGueltig = STAMM1.Check_Stamm_Gueltig(StammNr, DbError)
                                        If DbError Then GoTo fatal_error
                                        ' Membership is queried only on the first device row of
                                        ' each group and cached in HolderInGroup; the later device
                                        ' rows of that group reuse the cached value.
                                        If iz = 1 Then
                                            where = "where StammNr=" & CStr(StammNr) & " and GruppenNr=" & CStr(GrpNr)
                                            StammKey = ELS_5.Get_Field(Table, StammKeyHeader, where, DbError, False)
                                            If DbError Then GoTo fatal_error
                                            HolderInGroup(ii) = StammKey = CStr(StammNr)
                                        End If
                                        GruppeZugeordnet = HolderInGroup(ii)
                                        ' And binds tighter than Or, so this is an exclusive or:
                                        ' True when adding to a group the entry is not in, or
                                        ' removing from a group it is in, and False when the
                                        ' request would change nothing.
                                        CanDeleteOk = DeviceAdd And Not GruppeZugeordnet Or GruppeZugeordnet And Not DeviceAdd
                                        If CanDeleteOk Then
                                            ClearToAdd = DeviceAdd
                                            If Not DeviceAdd Then
                                                ' The group assignment is removed inside the device
                                                ' loop, before the rights of the current device are
                                                ' withdrawn further down.
                                                If Not GRUPPE1.Delete_Gruppen_Zuordnung(StammNr, GrpNr, False) Then
                                                    DbError = True
                                                    GoTo fatal_error
                                                End If
                                                UnSetGroup(ii) = True
                                            End If
                                        End If
                                        If DeviceAdd Then
                                            ' A failed transponder limit check inserts no rights
                                            ' for this device and clears ClearToAdd, which keeps
                                            ' the group assignment below from being inserted for
                                            ' this entry and device row.
                                            If Not HANDHELD1.Check_MaxTransponder(HhDeviceNr, StammNr, AddTrans(ii)) Then
                                                ClearToAdd = False
                                            Else
                                                If Not STAMM1.Insert_Device_Rechte(StammNr, HhDeviceNr, ZzNr, ELS_5.bediener, DeviceMandantNr, False, False, StammGueltig, False, AeAdded, ZeituInserted) Then
                                                    DbError = True
                                                    GoTo fatal_error
                                                End If
                                                ' Only a real addition (AeAdded or ZeituInserted)
                                                ' counts in KeyVal and marks the entry; otherwise a
                                                ' set TrspDeviceZuoErr raises this group's error
                                                ' count.
                                                If AeAdded Or ZeituInserted Then
                                                    ELS5_FCT.incrI(KeyVal, 1)
                                                    UnSetGroup(ii) = True
                                                ElseIf STAMM1.TrspDeviceZuoErr Then
                                                    TrspErrCnt = TrspErrCnt + 1
                                                End If
                                            End If
                                        ElseIf GruppeZugeordnet Then
                                            ' As an ElseIf after the add branch, this runs only
                                            ' when removing and the entry is in the group;
                                            ' GroupDeviceDeleteOk decides per device whether its
                                            ' rights may be withdrawn.
                                            CanDeleteOk = GRUPPE1.GroupDeviceDeleteOk(HhDeviceNr, StammNr, DbError)
                                            If DbError Then GoTo fatal_error
                                            If CanDeleteOk Then
                                                If Not STAMM1.Delete_Device_Rechte(StammNr, HhDeviceNr, ELS_5.bediener, DeviceMandantNr, False, StammGueltig, False, False, ZeituDeleted) Then
                                                    DbError = True
                                                    GoTo fatal_error
                                                End If
                                                If ZeituDeleted Then
                                                    ELS5_FCT.incrI(KeyVal, 1)
                                                    UnSetGroup(ii) = True
                                                End If
                                            End If
                                        End If
                                        ' Inserts the group assignment only when adding, the entry
                                        ' was not in the group, the limit check passed and no
                                        ' entry has yet hit a transponder error in this group.
                                        If DeviceAdd AndAlso Not GruppeZugeordnet Then
                                            If ClearToAdd Then
                                                CanDeleteOk = TrspErrCnt = 0
                                                If CanDeleteOk Then
                                                    If Not GRUPPE1.Insert_Gruppen_Zuordnung(StammNr, GrpNr, ELS_5.bediener, False) Then
                                                        DbError = True
                                                        GoTo fatal_error
                                                    End If
                                                    UnSetGroup(ii) = True
                                                End If
                                            End If
                                        End If
                                        '
                                        '// Fortschritt anzeigen
                                        TransCnt = TransCnt + 1
                                        ' Integer division: with TransMax = 20, TransCnt = 3 gives
                                        ' 300 \ 20 = 15. The label is redrawn, with a short pause,
                                        ' only when the whole percentage changes; other steps just
                                        ' let pending messages run.
                                        Procent = TransCnt * 100 \ TransMax
                                        If Procent <> LastProcent Then
                                            LastProcent = Procent
                                            lblInfo.Text = USINGX.using1I("( # % )", LastProcent)
                                            lblInfo.Refresh()
                                            ELS5_FCT.pause(30)
                                        Else
                                            ELS5_FCT.DoEvents(False)
                                        End If
                                    End If
                                Next
                            End With
                        Next
                    End If
                Next
            End With
            ' Only marked entries get their change record updated and their row in lv2 refreshed;
            ' skipped "FF" entries are never marked.
            If RefreshStamm Then
                With lv2
                    For ii = 0 To .SelectCount - 1
                        If UnSetGroup(ii) Then
                            StammNr = ELS5_FCT.valI(Mid(.SelectedItems(ii).Name, KeyOffset), False)
                            STAMM1.Update_StammAenderung(StammNr, ELS_5.bediener, False)
                            STAMM1.Refresh_Stamm_lv12(Nothing, lv2.SelectedItems(ii), StammNr, False)
                        End If
                    Next
                End With
            End If
        End If
		'
fatal_error: 
		' Every database error path jumps here; the rollback undoes the whole run, and the result
		' tags on the buttons are left unchanged.
		If DbError Then
			DATABASE.Rollback()
			Me.Tag = "cancel"
		Else
			' Verbuchung freigeben
			If DATABASE.Commit() Then
				Me.Tag = "ok"
				cmdOk_lv2X = True
			Else
				DATABASE.Rollback()
				Me.Tag = "cancel"
				GoTo end_fct
			End If
			'
			cmdOk.Tag = CStr(KeyVal)
			cmdEsc.Tag = CStr(SkipCnt)
		End If
        '
end_fct: 
        '
    End Function

	''' <summary>
	''' Walks entries outermost: for each selected entry of lv2 it visits the checked groups, and
	''' for each group whose membership would change it reads that group's devices and adds or
	''' withdraws rights per device. It reports only through Me.Tag and the button tags and returns
	''' nothing. StammRecordAdded records per entry whether any right changed, so the entry's change
	''' record is updated once.
	''' </summary>
	Private Sub cmdOk_lv2(ByVal lv2 As cyvilor.ctrl_lv, ByVal KeyOffset As Integer, ByVal RefreshStamm As Boolean)
		'
		' *******************************************************************
        ' * Funktion: Gruppen-Zuordnung - als HHT zuordnen, mehrere Kärtchen
		' *
		' * Parameters:
		' *    lv2           ListView : Empfangsliste
		' *    KeyOffset     Integer  : Offset ID
		' *    RefreshStamm  Boolean  : Refresh Stammliste übernehmen
		' *
		' * Änderungen:
		' *
        ' * 17.05.07
        '   Aktualisieren der Geräte-Kollektionszugehörigkeit
		' *******************************************************************
		'
		Dim KeyVal As Integer
		Dim SkipCnt As Integer
		Dim TransCnt As Integer
		Dim LastProcent As Integer
		Dim RecCnt As Integer
		'
		Dim DbError As Boolean
		Dim Abgeschlossen As Boolean
		Dim AeAdded As Boolean
		Dim ZeituDeleted As Boolean
		Dim ZeituInserted As Boolean
		'
		Dim Data(,) As String
		'
		Dim StammKeyHeader As String
		Dim Table As String
		Dim where As String
		Dim View As String
		Dim fields As String
		Dim StammKey As String
		'
		Dim StammNr, GrpNr, HhDeviceNr As Integer
		' One progress step per entry and checked group; a skipped "FF" entry adds no steps, so
		' the display can stop below 100 % when entries are skipped.
		Dim TransMax As Integer = lv2.SelectCount * lstGroups.CheckedIndices.Count
		Dim Procent As Integer
		Dim GrpIdx, Zeile, RecIdx As Integer
		Dim FieldCnt, MaxKey As Integer
		Dim ZzNr, DeviceMandantNr As Integer
		'
		Dim AddTrans As Boolean
		Dim CanDeleteOk As Boolean
		Dim StammRecordAdded As Boolean
		Dim DeviceAdd As Boolean = opt1(0).Checked

		Table = "quadalin.Gruppen_Zuordnung"
		StammKeyHeader = "StammNr"
		If ELS_5.BEREICHGRUPPEN Then
			View = "quadalin.VDevice_BE_GpZuordnung"
		Else
			View = "quadalin.VDevice_GpZuordnung"
		End If
		fields = "DeviceNr,ZeitzonenNr,Device_MandantNr"
		FieldCnt = 3
		MaxKey = ELS_5.Get_Count("quadalin.Devices", "", 0, DbError)
		If Not DbError Then
			lblInfo.Text = USINGX.using1I("( # % )", LastProcent)
			lblInfo.Refresh()
			Dim GruppeZugeordnet, ClearToAdd, StammGueltig As Boolean
			With lv2
				For Zeile = 0 To .SelectCount - 1
					' When adding, entries with "FF" at name positions 3-4 are counted in SkipCnt
					' and left untouched.
					If Mid(.SelectedItems(Zeile).Name, 3, 2) = "FF" And DeviceAdd Then
						ELS5_FCT.incrI(SkipCnt, 1)
					Else
						StammNr = ELS5_FCT.valI(Mid(.SelectedItems(Zeile).Name, KeyOffset), False)
						' Reset for each entry so no flag from the previous entry carries over.
						AddTrans = False
						StammRecordAdded = False
						StammGueltig = STAMM1.Check_Stamm_Gueltig(StammNr, DbError)
						If DbError Then GoTo fatal_error
						With lstGroups
							For GrpIdx = 0 To .Items.Count - 1
								If .GetItemChecked(GrpIdx) Then
									GrpNr = VB6.Support.GetItemData(lstGroups, GrpIdx)
									where = "where StammNr=" & CStr(StammNr) & " and GruppenNr=" & CStr(GrpNr)
									StammKey = ELS_5.Get_Field(Table, StammKeyHeader, where, DbError, False)
									If DbError Then GoTo fatal_error
									' Membership is read fresh for every entry-group pair.
									GruppeZugeordnet = StammKey = CStr(StammNr)
									CanDeleteOk = DeviceAdd And Not GruppeZugeordnet Or GruppeZugeordnet And Not DeviceAdd
									If CanDeleteOk Then
										ClearToAdd = DeviceAdd
										' AndAlso runs the delete only when removing, and then
										' once per group, before that group's device rights are
										' withdrawn.
										If Not DeviceAdd AndAlso Not GRUPPE1.Delete_Gruppen_Zuordnung(StammNr, GrpNr, False) Then
											DbError = True
											GoTo fatal_error
										End If
										' The group's devices are read only when membership would
										' change; other pairs go straight to the progress update.
										where = "where GruppenNr=" & CStr(GrpNr)
										ReDim Data(MaxKey, FieldCnt)
										If Not ELS_5.ReadXRowsXFields(View, fields, where, "", FieldCnt, MaxKey, Data, 100, RecCnt, Abgeschlossen, 0, 0) Then
											DbError = True
											GoTo fatal_error
										End If
										' Declared with an initializer inside the loop, so the
										' transponder error count restarts at 0 for each group.
										Dim TrspErrCnt As Integer = 0
										For RecIdx = 1 To RecCnt
											HhDeviceNr = ELS5_FCT.valI(Data(RecIdx, 1), False)
											ZzNr = ELS5_FCT.valI(Data(RecIdx, 2), False)
											DeviceMandantNr = ELS5_FCT.valI(Data(RecIdx, 3), False)
											If DeviceAdd Then
												' A failed limit check on any device clears
												' ClearToAdd for the whole group, so the group
												' assignment is not inserted for this entry even if
												' other devices succeeded.
												If Not HANDHELD1.Check_MaxTransponder(HhDeviceNr, StammNr, AddTrans) Then
													ClearToAdd = False
												Else
													If Not STAMM1.Insert_Device_Rechte(StammNr, HhDeviceNr, ZzNr, ELS_5.bediener, DeviceMandantNr, False, False, StammGueltig, False, AeAdded, ZeituInserted) Then
														DbError = True
														GoTo fatal_error
													End If
													If AeAdded Or ZeituInserted Then
														ELS5_FCT.incrI(KeyVal, 1)
														StammRecordAdded = True
													ElseIf STAMM1.TrspDeviceZuoErr Then
														TrspErrCnt = TrspErrCnt + 1
													End If
												End If
											Else
												' Removal path: each device's rights are withdrawn
												' only if GroupDeviceDeleteOk allows it for this
												' entry.
												CanDeleteOk = GRUPPE1.GroupDeviceDeleteOk(HhDeviceNr, StammNr, DbError)
												If DbError Then GoTo fatal_error
												If CanDeleteOk Then
													If Not STAMM1.Delete_Device_Rechte(StammNr, HhDeviceNr, ELS_5.bediener, DeviceMandantNr, False, StammGueltig, False, False, ZeituDeleted) Then
														DbError = True
														GoTo fatal_error
													End If
													If ZeituDeleted Then
														ELS5_FCT.incrI(KeyVal, 1)
														StammRecordAdded = True
													End If
												End If
											End If
										Next
										If DeviceAdd Then
											If ClearToAdd Then
												' Assigns the group if no device had a transponder
												' error, or if at least one did not: RecCnt = 3 with
												' TrspErrCnt = 1 gives 2 > 0 and inserts, while
												' RecCnt = 2 with TrspErrCnt = 2 gives 0 and does
												' not.
												CanDeleteOk = TrspErrCnt = 0
												If Not CanDeleteOk Then
													CanDeleteOk = RecCnt - TrspErrCnt > 0
												End If
												If CanDeleteOk AndAlso Not GRUPPE1.Insert_Gruppen_Zuordnung(StammNr, GrpNr, ELS_5.bediener, False) Then
													DbError = True
													GoTo fatal_error
												End If
											End If
										End If
									End If
									'
									'// Fortschritt anzeigen
									ELS5_FCT.incrI(TransCnt, 1)
									Procent = TransCnt * 100 \ TransMax
									If Procent <> LastProcent Then
										LastProcent = Procent
										lblInfo.Text = USINGX.using1I("( # % )", LastProcent)
										lblInfo.Refresh()
										ELS5_FCT.pause(30)
									Else
										ELS5_FCT.DoEvents(False)
									End If
								End If
							Next
						End With
						' The change record is updated once per entry if any device right changed;
						' the list row is refreshed only when the caller asked for it.
						If StammRecordAdded Then
							STAMM1.Update_StammAenderung(StammNr, ELS_5.bediener, False)
							If RefreshStamm Then
								STAMM1.Refresh_Stamm_lv12(Nothing, lv2.SelectedItems(Zeile), StammNr, False)
							End If
						End If
					End If
				Next
			End With
			'
fatal_error: 
			' Database errors land here from any depth of the loops; the rollback undoes the whole
			' run and the result counts in the button tags stay as they were.
			If DbError Then
				DATABASE.Rollback()
				Me.Tag = "cancel"
				Exit Sub
			End If
			'
			Me.Tag = "ok"
			' Verbuchung freigeben
			If Not DATABASE.Commit() Then
				' A failed commit turns the "ok" already set back into "cancel".
				DATABASE.Rollback()
				Me.Tag = "cancel"
				Exit Sub
			End If
			'
			' Verbuchung OK
			cmdOk.Tag = CStr(KeyVal)
			cmdEsc.Tag = CStr(SkipCnt)
		Else
			' A failed device count rolls back before any write and reports cancel.
			DATABASE.Rollback()
			Me.Tag = "cancel"
		End If
    End Sub
	
	''' <summary>
	''' While MousePointer is nonzero a routine is running, and its DoEvents calls can deliver this
	''' click; DialogResult None keeps the dialog open in that case.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		'
		' *******************************************************************
		' * Funktion: Button "Abbrechen" betätigt
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 17.05.00
		' *******************************************************************
		'
		'//kein MousePointer-Wechsel!
		If MousePointer <> 0 Then
			DialogResult = Windows.Forms.DialogResult.None
            GoTo end_fct
        End If

        ' Me.Tag and UnloadMode are set before DialogResult, because setting DialogResult closes a
        ' modal dialog and FormClosing reads UnloadMode.
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
end_fct: 
    End Sub
	
	''' <summary>
	''' cmdOk.Tag selects the routine: "Key_Stamms" runs cmdOk_lv2X on els5F.lv2 with key offset 6
	''' and row refresh, and any other value runs cmdOk_lv2 on cardshowF.lvCardShow with offset 15
	''' and no refresh. The wait cursor set first also makes both click handlers ignore clicks that
	''' arrive during DoEvents.
	''' </summary>
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		'
		' *******************************************************************
		' * Funktion: Button "OK" betätigt
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' *
		' * Änderungen:
		' *
		' * 09.01.01
		' *   übergibt in allen Fällen TRUE, falls erfolgreich; FALSE bei
		' *   Fehler (incl. ESC aus Stammliste anwählen)
		' *
		' * 29.05.00
		' *******************************************************************
		'
		'//kein MousePointer-Wechsel!
		If MousePointer <> 0 Then GoTo end_fct
        '
        '// call back with mouse pointer state
        MousePointer = 11
        '
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
        '
        If CStr(cmdOk.Tag) = "Key_Stamms" Then
            '
            If Not cmdOk_lv2X(els5F.lv2, 6, True) Then
                '
                cmdOk.Enabled = True
                ' Only cmdOk_lv2X can report failure here; the dialog stays open with its buttons
                ' re-enabled so the user can change the selection or cancel.
                cmdEsc.Enabled = True
                '
                MousePointer = 0
                GoTo end_fct
            End If
            '
        Else
            '
            cmdOk_lv2(cardshowF.lvCardShow, 15, False)
        End If
        '
        MousePointer = 0
        ' The cmdOk_lv2 path always ends with DialogResult OK, even when it set Me.Tag to
        ' "cancel", so the outcome must be read from Me.Tag.
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        DialogResult = Windows.Forms.DialogResult.OK
        '
end_fct: 
    End Sub
	
	Private Sub cmdSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAll.Click
		'
		' *******************************************************************
		' * Funktion: Button "Alle anhaken" betätigt
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 29.05.00
		' * 04.07.00
		' *   Bereich 1..Toplevel bearbeiten, falls mehr Einträge
		' *   als angezeigte Rows existieren
		' *******************************************************************
		'
		Dim i As Integer
		With lstGroups
			If .Items.Count > 0 Then
				For i = 0 To .Items.Count - 1
					If Not .GetItemChecked(i) Then
						.SetItemChecked(i, True)
					End If
				Next 
				
				' After the loop i equals Items.Count, so i - 1 is the last index; the list
				' scrolls to the last group and selects it, and clearing SelectedIndex first
				' forces a fresh selection.
				.SelectedIndex = -1
				.TopIndex = i - 1
				.SelectedIndex = i - 1
			End If
		End With
    End Sub
	
	Private Sub cmdUnSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnSetAll.Click
		'
		' *******************************************************************
		' * Funktion: Button "Abhaken" betätigt
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 29.05.00
		' * 04.07.00
		' *   Alle Einträge in List-Control abhaken, auch solche, die
		' *   nicht gesehen werden
		' *******************************************************************
		'
		Dim i As Integer
		With lstGroups
			If .Items.Count > 0 Then
				For i = 0 To .Items.Count - 1
					If .GetItemChecked(i) Then
						.SetItemChecked(i, False)
					End If
				Next 
				
				' Scrolls back to the first group and selects it.
				.SelectedIndex = -1
				.TopIndex = 0
				.SelectedIndex = 0
				
			End If
		End With
    End Sub
	
	Private Sub lstGroups_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstGroups.GotFocus
		'
		' *******************************************************************
		' * Funktion: ListControl erhält Fokus (Farbe aktiv)
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 15.06.00
		' *******************************************************************
		'
		'//Hintergrundfarbe setzen
		lstGroups.BackColor = System.Drawing.SystemColors.Window
    End Sub
	
	''' <summary>
	''' Ivory marks the list as inactive; GotFocus restores the system window color.
	''' </summary>
	Private Sub lstGroups_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstGroups.LostFocus
		'
		' *******************************************************************
		' * Funktion: List-Control verliert Fokus (Farbe inaktiv)
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 15.06.00
		' *******************************************************************
		'
		'//Hintergrundfarbe setzen
		lstGroups.BackColor = System.Drawing.Color.Ivory
    End Sub
	
	Private Sub grantgroupF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		'
		' *******************************************************************
		' * Funktion: Form-Steuerung
		' *
		' * Parameters:
		' *    KeyCode As Integer  : DrückTaste
		' *    Shift As Integer    : Shift-Taste
		' *
		' * Änderungen:
		' *
		' * 17.05.00
		' *******************************************************************
		
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			' Only F1 without Shift, Ctrl or Alt is handled, and it opens help with context 0.
			Select Case eventArgs.KeyCode
				Case System.Windows.Forms.Keys.F1
					els5F.ShowHelpContextID(0)
			End Select
			'
		End If
	End Sub
	
	''' <summary>
	''' Fills the group list under a wait cursor, passing lstGroups.Tag and the numeric value of
	''' Me.Tag to Get_Gruppen_lst, so both must be set before the form is shown.
	''' </summary>
	Private Sub grantgroupF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		'
		' *******************************************************************
		' * Funktion: Form wird angezeigt
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 16.05.00
		' *******************************************************************
		'
        '// Wartecursor aufzeigen
        MousePointer = 11
        Me.Refresh()
        '
        '//alle Gruppen einstellen
        GRUPPE1.Get_Gruppen_lst(lstGroups, CStr(lstGroups.Tag), ELS5_FCT.valI(CStr(Me.Tag), False))
        '
        cmdOk.Enabled = True
        ' The buttons are enabled only after the list is filled; Load leaves them disabled.
        cmdEsc.Enabled = True
		'
		'//normaler Cursor
		MousePointer = 0
		'
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
	
	Private Sub grantgroupF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'
		' *******************************************************************
		' * Funktion: Form wird geladen
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 15.06.00
		' * 04.07.00
		' *   Exclusive; Loading Frame
		' *******************************************************************
		
		If Not FormLoaded Then
			
			' The guard makes the initialization run once per instance, and UnloadMode stays
			' ulLoading until Shown.
			FormLoaded = True
			UnloadMode = CONSTS.UnloadModeEnum.ulLoading
			'
			'//Frame in die Mitte setzen
			Me.CenterToParent()
			'
			'//Sprache: Form-Elemente initialisieren
            Me.Text = LG(927)
            lblGroups.Text = LG(907)
            lblInfo.Text = LG(933)

            ' opt1(0) is the option both routines read as DeviceAdd; opt1(1) is the alternative
            ' that removes.
            opt1(0).Text = LG(929)
            opt1(1).Text = LG(930)

            cmdUnSetAll.Text = LG(7)
            cmdSetAll.Text = LG(8)
            cmdOk.Text = LG(9)
            cmdEsc.Text = LG(10)

            cmdOk.Enabled = False
            cmdEsc.Enabled = False
        End If

    End Sub
	
	Private Sub grantgroupF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		'
		' *******************************************************************
		' * Funktion: Form wird entladen
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Änderungen:
		' *
		' * 15.06.00
		' *******************************************************************
		
		Select Case Me.UnloadMode
			' Only a close while ulUser, such as the window's close box, is treated as a cancel;
			' the OK, Esc and Unload paths set their own mode first.
			Case CONSTS.UnloadModeEnum.ulUser
				'//Abbruchbestätigung durch Closing - event
				Me.Tag = "cancel"
		End Select
	End Sub
	
	''' <summary>
	''' Resetting FormLoaded makes any later call to Unload do nothing.
	''' </summary>
	Private Sub grantgroupF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		'
		' *******************************************************************
		' * Funktion: Form ist jetzt aus MDI Form Window List entfernt
		' *
		' * Parameters:
		' *    EventSender As Control  : Steuerung
		' *    EventArgs As Integer    : keine Argumente
		' *
		' * Bemerkung:
		' *   Ein mit DoEvents abgesetzter Unload kann zwischenzeitlich bereits
		' *   stattgefunden haben
		' *
		' * Änderungen:
		' *
		' * 15.06.00
		' *******************************************************************
		'
		'//Formglobale variable zurücksetzen
		FormLoaded = False
    End Sub
End Class
