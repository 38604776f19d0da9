' Lists temporary access rights of cards on devices in a multi-select list view and lets the
' operator refresh, print, create or delete them. temprechteF_Load builds the columns and calls
' Get_TempRechte, which reads every row of the view and colours each entry by lock state, validity
' and two activation flags. It also stores key values in each item's Tag and records the SubItem
' positions of the key columns in form fields. cmdDelete_Click reads those Tags and columns back,
' restores the previous device right through ReDoTempEntry where the flags require it, and removes
' the entry through DeleteTempEntry. The MousePointer value doubles as a busy flag that each
' command handler and FormClosing check, and the context-menu items defer their actions to Timer1.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class temprechteF
    Inherits System.Windows.Forms.Form
    '------------------------------------------------------
    'temprecht.frm
    '------------------------------------------------------
    Const Edit_New As Integer = 1
    Const Edit_Props As Integer = 2
    Const Edit_Delete As Integer = 3
    Const Edit_Refresh As Integer = 4
    '
    Dim f1 As findlvF
    ''' <summary>
    ''' SubItem indexes of the key columns, written while Get_TempRechte builds each row and read by
    ''' cmdDelete_Click and lvTempRechte_ClickX. They are one higher when ShowMandant adds the
    ''' Mandant column, and they stay 0 until a first row has been loaded.
    ''' </summary>
    Dim StammNrCol As Integer
    Dim DeviceNrCol As Integer
    Dim ZzoneNrCol As Integer
    Dim GuVonCol As Integer
    Dim GuBisCol As Integer
    Dim StatusCol As Integer
    '
    Dim MenuAction As Integer
    '
    Dim FrmMousePtr As Integer

    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            ' Only 0, 11 and 13 map to a cursor; any other value raises run-time error 5, and
            ' FrmMousePtr already holds that value when the error is raised.
            Select Case FrmMousePtr
                Case 0  ' Default
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11  ' Hourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13  ' Pfeil mit kleiner Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5) ' Invalid procedure call or argument
            End Select
        End Set
    End Property

    '++V1.0.3
    Public Function Select_Trsp_Icon(Optional ByVal TrspTyp As String = "", Optional ByVal UseZE0Icon As Boolean = False) As Integer
        ' Maps a transponder type code to an index in the small-icon list, and UseZE0Icon picks
        ' the second index of each pair, which Get_TempRechte uses for cards outside their
        ' validity period. An empty code depends on BUT_VERSION; an unknown code gets the same
        ' pair as an empty code without BUT_VERSION. For example, "01" gives 3, or 10 with
        ' UseZE0Icon, and "0A" gives the same 7/14 pair as an empty code with BUT_VERSION.
        If TrspTyp = "" Then
            If BUT_VERSION Then
                If UseZE0Icon = True Then Select_Trsp_Icon = 14 Else Select_Trsp_Icon = 7
            Else
                If UseZE0Icon = True Then Select_Trsp_Icon = 15 Else Select_Trsp_Icon = 8
            End If
        ElseIf TrspTyp = "00" Then   ' 8-digit snr
            If UseZE0Icon = True Then Select_Trsp_Icon = 9 Else Select_Trsp_Icon = 2
        ElseIf TrspTyp = "01" Then  ' 14-digit snr
            If UseZE0Icon = True Then Select_Trsp_Icon = 10 Else Select_Trsp_Icon = 3
        ElseIf TrspTyp = "02" Then  ' ichcode
            If UseZE0Icon = True Then Select_Trsp_Icon = 12 Else Select_Trsp_Icon = 5
        ElseIf TrspTyp = "03" Then  ' Ftrsp
            If UseZE0Icon = True Then Select_Trsp_Icon = 13 Else Select_Trsp_Icon = 6
        ElseIf TrspTyp = "0A" Then  ' MatCode
            If UseZE0Icon = True Then Select_Trsp_Icon = 14 Else Select_Trsp_Icon = 7
        ElseIf TrspTyp = "0C" Then  ' card no
            If UseZE0Icon = True Then Select_Trsp_Icon = 11 Else Select_Trsp_Icon = 4
            '++3.3.1
        ElseIf TrspTyp = "2A" Then  ' CompactReader
            If UseZE0Icon = True Then Select_Trsp_Icon = 27 Else Select_Trsp_Icon = 26
            '++3.3.2
        ElseIf TrspTyp = "2B" Then  ' Spin-Leser
            If UseZE0Icon = True Then Select_Trsp_Icon = 29 Else Select_Trsp_Icon = 28
        Else
            If UseZE0Icon = True Then Select_Trsp_Icon = 15 Else Select_Trsp_Icon = 8
        End If
    End Function

    ''' <summary>
    ''' The first call writes "Version major.minor" into the status panel; because VersionShown is
    ''' Static, every later call clears the panel to dots instead. Get_TempRechte calls this at the
    ''' end of each load, so the version is visible only after the first load.
    ''' </summary>
    Private Sub Display_VersionInfo()
        Static VersionShown As Boolean
        Dim s As String
        If VersionShown Then
            stb2.Items.Item(0).Text = ".........."
        Else
            s = using2I("Version #.#", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
            If My.Application.Info.Version.Revision > 0 Then
                ' The revision is appended as a lowercase letter through its character code:
                ' revision 1 gives "a", 3 gives "c", and 0 adds nothing.
                s = s & Chr(My.Application.Info.Version.Revision + 96)
            End If
            stb2.Items.Item(0).Text = s
            VersionShown = True
        End If
    End Sub

    '------------------------------------------------------
    '
    Private Function ReDoTempEntry(ByVal LfdNr As Integer, _
                ByVal StammNr As Integer, _
                ByVal DeviceNr As Integer, _
                ByVal ZeitzonenNrZuvor As Integer, _
                ByVal DeviceMndt As Integer) As Boolean
        '
        ReDoTempEntry = False
        '
        If ZeitzonenNrZuvor = 0 Then
            ' Restores the device right that existed before the temporary one. A previous time
            ' zone of 0 means there was none, so the device right is deleted; otherwise it is
            ' inserted again with that zone. If either helper fails, the function returns False
            ' and cmdDelete_Click stops before deleting the temporary entry.
            If Not Delete_Device_Rechte(StammNr, _
                    DeviceNr, bediener, DeviceMndt, True) Then Exit Function
        Else
            If Not Insert_Device_Rechte(StammNr, _
                    DeviceNr, ZeitzonenNrZuvor, bediener, DeviceMndt, True) Then Exit Function
        End If
        '
        ReDoTempEntry = True
    End Function

    '------------------------------------------------------
    '
    Private Function DeleteTempEntry(ByVal LfdNr As Integer, _
                ByVal StammNr As Integer, _
                ByVal DeviceNr As Integer, _
                ByVal GuVon As String, _
                ByVal GuBis As String, _
                ByVal DeviceMndt As Integer) As Boolean
        '
        Dim f As Boolean
        '
        Dim sStatement As String
        Dim sDetails As String

        ' Deletes a single row, identified by its running number LfdNr, and returns True only when
        ' SQL_ExecDeleteStatement succeeds. GuVon and GuBis are the formatted texts taken from the
        ' list cells, not database values.
        DeleteTempEntry = False
        '
        '--Bew-delete--
        sStatement = using2S("delete from # where LfdNr=#", "quadalin.Device_TempRechte", CStr(LfdNr))
        ' sDetails is the readable description handed to the delete call: card name, reader name
        ' and the first 16 characters of the from and to texts, joined by " - " and " ... ".
        sDetails = Get_KartenName20(StammNr) & " - "
        sDetails = sDetails & Get_LeserName20(DeviceNr) & " - "
        '++V1.0.3
        sDetails = sDetails & Mid(GuVon, 1, 16) & " ... " & Mid(GuBis, 1, 16)
        ' The statement runs under the table id TBL_TEMPRECHT, with the operator in bediener and
        ' the device's Mandant number.
        If Not SQL_ExecDeleteStatement(TBL_TEMPRECHT, "", sDetails, sStatement, 0, f, bediener, DeviceMndt, True) Then Exit Function
        '
        DeleteTempEntry = True
    End Function

    '------------------------------------------------------
    'Display all temporary rights entries
    '------------------------------------------------------
    Private Function Get_TempRechte(ByVal IsRefresh As Boolean) As Boolean
        '
        Dim Count%
        Dim NwLong1&, NwLong2&, NwLong3&
        Dim NwLog1 As Boolean, LoopError As Boolean
        '
        Dim iindex%, i%, j%, LfdZaehler%, AktualisierenIndex%
        Dim wert$, ItemStr$
        Dim ListItm As System.Windows.Forms.ListViewItem
        Dim ListItm_IconIndex As Integer
        Dim EndedColor As Boolean
        Dim ZellenWert As Integer
        Dim MissingGuVonAktivieren As Boolean
        Dim MissingGuBisDeaktivieren As Boolean
        Dim AlreadyScheduled As Boolean
        '
        lvTempRechte.Clear(False)    ' !!!!
        ' The rows are emptied first, so each call rebuilds the whole list rather than merging new
        ' rows into it.
        If IsRefresh Then pause(200) Else pause(20)
        '
        Const TableName As String = "quadalin.VDevice_TempRechte"
        ' Felder lists the view columns in query order, and the FeldNr_ constants below are their
        ' 1-based positions in this list (LfdNr is 1, LeserNr is 15, DeviceMandantNr is 28).
        ' Adding or moving a name here means renumbering the constants and FieldsCount.
        Const Felder = "LfdNr,StammNr,TransponderTyp,TransponderSNr," & _
                                "Name,Vorname,KartenNr,gesperrt,StammGueltigVon,StammGueltigBis," & _
                                "LineNr,DeviceNr,DeviceTyp,DeviceDesc,LeserNr," & _
                                "TempGueltigVon,TempGueltigBis,TempGuVonAktivieren," & _
                                "TempGuBisDeaktivieren,ZeitzonenNrZuvor,ZeitzonenNr,TimezoneDesc," & _
                                "ErstelltAm,ErstelltVon,LetzteAenderungAm,LetzteAenderungVon," & _
                                "StammMandantNr,DeviceMandantNr"
        Const FeldNr_LfdNr = 1
        Const FeldNr_StammNr = 2
        Const FeldNr_TrspTyp = 3
        Const FeldNr_Name = 5
        Const FeldNr_Vorname = 6
        Const FeldNr_KartenNr = 7
        Const FeldNr_Gesperrt = 8
        Const FeldNr_GueltigVon = 9
        Const FeldNr_GueltigBis = 10
        Const FeldNr_DeviceNr = 12
        Const FeldNr_DeviceTyp = 13
        Const FeldNr_DeviceDesc = 14
        Const FeldNr_LeserNr = 15
        Const FeldNr_TempGueltigVon = 16
        Const FeldNr_TempGueltigBis = 17
        Const FeldNr_TempGuVonAktivieren = 18
        Const FeldNr_TempGuBisDeaktivieren = 19
        Const FeldNr_ZeitzonenNrZuvor = 20
        Const FeldNr_ZeitzonenNr = 21
        Const FeldNr_ErstelltAm = 23
        Const FeldNr_ErstelltVon = 24
        Const FeldNr_LetzteAenderungAm = 25
        Const FeldNr_LetzteAenderungVon = 26
        Const FeldNr_StammMandantNr = 27
        Const FeldNr_DeviceMandantNr = 28
        '
        Const FieldsCount% = 28
        '
        Dim RecordsCount As Integer
        Dim DeviceMndtNr As Integer
        Dim FieldContents(,) As String
        Dim EOF_Reached As Boolean
        '++V1.0.5
        Const SortOrder As String = "order by TempGueltigVon,TempGueltigBis,Name,Vorname,KartenNr,StammNr,DeviceTyp,DeviceDesc,LeserNr,DeviceNr,LfdNr"
        '
        Count = Get_Count(TableName, "", 0, LoopError)
        ' A failed count or an empty view jumps straight to END_LIST; the list stays empty, and
        ' the buttons are still updated there.
        If LoopError Then GoTo END_LIST
        If Count = 0 Then GoTo END_LIST
        '
        ReDim FieldContents(Count, FieldsCount)
        '
        CheckMandant = True
        '++V1.0.5
        If Not ReadXRowsXFields(TableName, Felder, "", SortOrder, FieldsCount, Count, FieldContents, 100, RecordsCount, EOF_Reached) Then GoTo END_LIST
        '++V1.0.2(.NET)
        'Display all temporary rights entries
        NwLong3 = valInt64(CStr(DateToInt32()) & str0(TimeToInt32(), 4)) 'Aktuelles Datum vom Server
        ' The rows are read in SortOrder and indexed from 1 in both dimensions of FieldContents;
        ' the loop runs to RecordsCount, the number of rows actually read, not to Count.
        For iindex = 1 To RecordsCount
            '
            wert = FieldContents(iindex, FeldNr_TrspTyp)
            ' The icon starts from the transponder type; a locked card replaces it with index 16,
            ' and an expired card replaces it with the second icon of the same type's pair.
            ListItm_IconIndex = Select_Trsp_Icon(wert)
            EndedColor = False
            ' A gesperrt value of 1 marks the card as locked. Locked cards skip the validity
            ' check, so a card that is both locked and expired is shown as locked.
            NwLog1 = (valI(FieldContents(iindex, FeldNr_Gesperrt)) = 1)
            If NwLog1 Then  ' Artikel wurde gesperrt
                ' if the card is locked, use the locked icon (index 16)
                ListItm_IconIndex = 16
            Else ' Transponder-ID nicht gesperrt
                NwLong1 = DateTimeDbToInt64(FieldContents(iindex, FeldNr_GueltigVon))
                NwLong2 = DateTimeDbToInt64(FieldContents(iindex, FeldNr_GueltigBis))
                ' NwLong3 places the 4-digit time after the date number, so a plain integer
                ' comparison orders by date and then by time. The card counts as valid when now
                ' lies between GueltigVon and GueltigBis, both inclusive, provided
                ' DateTimeDbToInt64 produces the same layout.
                If NwLong1 <= NwLong3 And NwLong2 >= NwLong3 Then
                    ' Transponder-ID noch gültig
                Else
                    ' The expired icon is the UseZE0Icon index of Select_Trsp_Icon for the same
                    ' transponder type.
                    EndedColor = True
                    ' Transponder-ID nicht mehr gültig
                    ListItm_IconIndex = Select_Trsp_Icon(wert, True)
                End If
            End If
            '
            ItemStr = NameVorname(FieldContents(iindex, FeldNr_Name), FieldContents(iindex, FeldNr_Vorname))
            '
            'add a Card in list
            ListItm = lvTempRechte.ListItems.Add(ItemStr, ListItm_IconIndex)
            If iindex = 1 Then ListItm.Selected = False
            '
            If NwLog1 Then
                ' Artikel wurde gesperrt
                ' also use a red font.
                ListItm.ForeColor = Color.Red
            End If

            ' j follows the SubItem index of the cell just added, with 0 being the item text (the
            ' name). Without ShowMandant, StammNr lands at 1, DeviceNr at 5, the time zone at 7,
            ' from and to at 8 and 9, and the status at 10; with ShowMandant each is one higher.
            ' This order must match the column headers added in temprechteF_Load.
            j = 0
            ' Mandanten-Nr
            ' only, if MANDANTEN-VERSION is true
            ' and only if the user is allowed to see ALL
            ZellenWert = valI(FieldContents(iindex, FeldNr_StammMandantNr))
            ' DeviceMndtNr fills the Mandant column and the Tag and is passed to the database
            ' calls on delete; ZellenWert, the card's Mandant, goes only into the Tag.
            DeviceMndtNr = valI(FieldContents(iindex, FeldNr_DeviceMandantNr))
            If ShowMandant Then
                '++V2.0.18
                ListItm.SubItems.Add(CStr(DeviceMndtNr))
                j = 1
            End If
            j = j + 1
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_StammNr))
            StammNrCol = j
            j = j + 1
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_KartenNr))
            j = j + 1
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_DeviceDesc))
            j = j + 1
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_DeviceTyp))
            j = j + 1
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_DeviceNr))
            DeviceNrCol = j
            j = j + 1
            ' Leser-Nr
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_LeserNr))
            j = j + 1
            ' LfdZaehler holds the previous time zone number, and the cell reads previous,
            ' current, previous; for example, zones 3 and 7 give "3 ->7 ->3".
            LfdZaehler = valI(FieldContents(iindex, FeldNr_ZeitzonenNrZuvor))
            ListItm.SubItems.Add(CStr(LfdZaehler) & " ->" & _
                        FieldContents(iindex, FeldNr_ZeitzonenNr) & " ->" & CStr(LfdZaehler))
            ZzoneNrCol = j
            j = j + 1
            ' Gültig von
            ListItm.SubItems.Add(DateTimeDbToGrSS(FieldContents(iindex, FeldNr_TempGueltigVon)))
            GuVonCol = j
            j = j + 1
            ' Gültig bis
            ListItm.SubItems.Add(DateTimeDbToGrSS(FieldContents(iindex, FeldNr_TempGueltigBis)))
            GuBisCol = j
            j = j + 1
            '
            ' ---- Status
            '
            MissingGuVonAktivieren = (FieldContents(iindex, FeldNr_TempGuVonAktivieren) = "0")
            MissingGuBisDeaktivieren = (FieldContents(iindex, FeldNr_TempGuBisDeaktivieren) = "0")
            AlreadyScheduled = (FieldContents(iindex, FeldNr_TempGuBisDeaktivieren) = "2")
            '----
            If NwLog1 Then
                If MissingGuBisDeaktivieren Then
                    ListItm.SubItems.Add("---")
                    ListItm.ForeColor = ColorTranslator.FromOle(&HC000C0)
                    ListItm.BackColor = Color.GhostWhite
                ElseIf AlreadyScheduled Then
                    ListItm.SubItems.Add("<!>")
                    ListItm.ForeColor = Color.Magenta
                    ListItm.BackColor = Color.GhostWhite
                Else
                    ListItm.SubItems.Add(lg(1))    '"gesperrt")
                End If
            ElseIf EndedColor Then
                If MissingGuBisDeaktivieren Then
                    ListItm.SubItems.Add("---")
                    ListItm.ForeColor = ColorTranslator.FromOle(&HC000C0)
                    ListItm.BackColor = Color.GhostWhite
                ElseIf AlreadyScheduled Then
                    ListItm.SubItems.Add("<!>")
                    ListItm.ForeColor = Color.Magenta
                    ListItm.BackColor = Color.GhostWhite
                Else
                    ListItm.SubItems.Add(lg(2))    '"beendet")
                End If
            ElseIf MissingGuVonAktivieren And MissingGuBisDeaktivieren Then
                ListItm.SubItems.Add("---")  ' veraltet
                ListItm.ForeColor = ColorTranslator.FromOle(&HC000C0)
                ListItm.BackColor = Color.GhostWhite
            ElseIf Not MissingGuVonAktivieren Then
                ListItm.SubItems.Add(".....")
            ElseIf MissingGuVonAktivieren And Not (MissingGuBisDeaktivieren Or AlreadyScheduled) Then
                ListItm.SubItems.Add(lg(3))    '"aktiviert")
            ElseIf MissingGuVonAktivieren And AlreadyScheduled Then
                ListItm.SubItems.Add("<!>")
                ListItm.ForeColor = Color.Magenta
                ListItm.BackColor = Color.GhostWhite
            Else
                ListItm.SubItems.Add("<?>")
                ListItm.ForeColor = Color.Red
            End If
            '
            StatusCol = j
            '
            'store the updating data for each entry
            '
            ItemStr = str0(ZellenWert, 4) & ":" & str0(DeviceMndtNr, 4) & ":" & str0(LfdZaehler, 2)
            ItemStr = ItemStr & ":" & FieldContents(iindex, FeldNr_TempGuVonAktivieren) & ":" & _
                        FieldContents(iindex, FeldNr_TempGuBisDeaktivieren) & ":" & FieldContents(iindex, FeldNr_LfdNr)
            ' The Tag is read by fixed position: cmdDelete_Click reads 1-4, 6-9, 11-12, 14, 16 and
            ' 18 onward, and cmdRefresh_Click reads 18 onward. In order, these hold the card
            ' Mandant, the device Mandant, the previous zone, the activation flag, the
            ' deactivation flag and LfdNr. The positions hold only while str0 yields exactly 4, 4
            ' and 2 characters and each flag is one character; for example, "0001:0002:03:0:1:57"
            ' gives LfdNr 57.
            ListItm.Tag = ItemStr
            '
            j = j + 1
            'Erstellt am
            ListItm.SubItems.Add(DateTimeDbToGr(FieldContents(iindex, FeldNr_ErstelltAm)))
            j = j + 1
            'Erstellt von
            ListItm.SubItems.Add(FieldContents(iindex, FeldNr_ErstelltVon))
            j = j + 1
            'Letzte Aenderung am
            If FieldContents(iindex, FeldNr_LetzteAenderungAm) = "" Then
                '----------------------------------
                ListItm.SubItems.Add("..........")   ' 10 dots, no date!!
            Else
                ListItm.SubItems.Add(DateTimeDbToGr(FieldContents(iindex, FeldNr_LetzteAenderungAm)))
            End If
            j = j + 1
            '++V2.0.19
            If FieldContents(iindex, FeldNr_LetzteAenderungVon) = "" Then
                '----------------------------------
                ListItm.SubItems.Add("..........")   ' 10 dots, no name!!
            Else
                'Letzte Aenderung von
                ListItm.SubItems.Add(FieldContents(iindex, FeldNr_LetzteAenderungVon))
            End If
            ' On a refresh, lstTemp holds the LfdNr of each row that was not selected before, as
            ' filled by cmdRefresh_Click. Every reloaded row whose LfdNr is not found there is
            ' selected and scrolled into view. This keeps the old selection and also selects rows
            ' that are new since the last load: if rows 5, 6 and 7 had 6 selected, lstTemp holds 5
            ' and 7, and reloaded rows 5, 6, 7 and 8 select 6 and 8.
            If IsRefresh Then
                AktualisierenIndex = valI(FieldContents(iindex, FeldNr_LfdNr))
                NwLog1 = False
                ' A linear search per row compares against the item data stored by SetItemData,
                ' not the item text.
                For i = 0 To lstTemp.Items.Count - 1
                    If GetItemData(lstTemp, i) = AktualisierenIndex Then
                        NwLog1 = True
                        Exit For
                    End If
                Next i
                If Not NwLog1 Then
                    ListItm.Selected = True
                    ListItm.EnsureVisible()
                    ListItm.Focused = True
                End If
            End If
        Next iindex
        '
END_LIST:
        ' END_LIST is reached both after the loop and from the early jumps, so the print button,
        ' focus and New enabling always follow whatever the list now holds.
        Erase FieldContents
        '
        ' Drucken
        cmdPrint.Enabled = lvTempRechte.Count > 0
        ' When rows exist but none is selected, focus goes to SelectedItem if the control reports
        ' one, otherwise to the last row.
        If lvTempRechte.SelectCount = 0 And lvTempRechte.Count > 0 Then
            If lvTempRechte.SelectedItem IsNot Nothing Then
                lvTempRechte.SelectedItem.Focused = True
            Else
                lvTempRechte.ListItems(lvTempRechte.Count - 1).Focused = True
            End If
        End If
        '++V1.0.24.prod
        cmdNew.Enabled = (StammTypUpdateAllOk And (Not ShowMandant))
        '++V2.0.18
        mEdit_New.Enabled = (StammTypUpdateAllOk And (Not ShowMandant))
        '
        Display_VersionInfo()
        ' Every path, including the early jumps to END_LIST, reaches this assignment, so the
        ' result is True even when the count or the read failed.
        Get_TempRechte = True
        '
    End Function

    ''' <summary>
    ''' Deletes every selected temporary right. It refreshes the list first, asks once for
    ''' confirmation, and then repeatedly takes the first selected row. For each row it parses the
    ''' Tag and the key cells, restores the previous device right where the flags require it,
    ''' deletes the database row and removes the list item. The loop ends when no selection is left,
    ''' at the first failing database step, or at a flag character it does not know; rows not yet
    ''' handled remain selected.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        '
        ' Rechte-Eintragung löschen
        '
        If MousePointer <> 0 Then ' Default
            Beep()
            Exit Sub
        End If
        '++V1.0.24.prod
        cmdRefresh_Click(cmdRefresh, New System.EventArgs())
        ' The refresh above runs while MousePointer is still 0, which cmdRefresh_Click requires.
        ' It keeps the user's selection and also selects rows added since the last load, so this
        ' check and the loop below work on the reloaded selection.
        If lvTempRechte.SelectCount = 0 Then
            Beep()
            Exit Sub
        End If
        '
        Dim j As Integer
        Dim DeleteCount1 As Integer, DeleteCount2 As Integer
        Dim SelectedItmGuVon As String, SelectedItmGuBis As String
        Dim SelectedItmStammNr As Integer
        Dim SelectedItmDeviceNr As Integer
        Dim SelectedItmLfdNr As Integer
        Dim ListItm As System.Windows.Forms.ListViewItem
        Dim ListItemTag As String
        Dim StammMndt As Integer
        Dim StammTempRechteZuvor As Integer, DeviceMndt As Integer
        Dim SelectedItmTempGuVonAktivieren As String
        Dim SelectedItmTempGuBisDeaktivieren As String
        Dim ListItminfo As Boolean
        '
        Dim answer As Microsoft.VisualBasic.MsgBoxStyle
        Dim msg As String
        Dim index11 As String = lvTempRechte.SelectedItemsString(3, ",")
        '
        'Frage stellen
        If lvTempRechte.SelectCount = 1 Then
            ListItm = lvTempRechte.SelectedItem
            ' answer starts at 0, which leaves Yes as the default button. For a single
            ' non-GhostWhite row, for a mixed selection and for an all-non-GhostWhite selection it
            ' becomes DefaultButton2, making No the default; only GhostWhite rows ("---" or "<!>")
            ' keep Yes as the default.
            If ListItm.BackColor = Color.GhostWhite Then
                msg = using1S(lg(4), index11)
            Else
                msg = using1S(lg(5), index11)
                answer = MsgBoxStyle.DefaultButton2
            End If
        Else
            ' Counts GhostWhite rows into DeleteCount1 and all others into DeleteCount2; the mix
            ' picks one of three texts.
            For j = 0 To lvTempRechte.SelectedItems.Count - 1
                '
                ListItm = lvTempRechte.SelectedItems(j)
                If ListItm.BackColor = Color.GhostWhite Then
                    '
                    DeleteCount1 = DeleteCount1 + 1
                    '
                Else
                    DeleteCount2 = DeleteCount2 + 1
                End If
            Next j
            If DeleteCount1 > 0 And DeleteCount2 > 0 Then
                msg = using1S(lg(6), index11)
                answer = MsgBoxStyle.DefaultButton2
            ElseIf DeleteCount1 > 0 And DeleteCount2 = 0 Then
                msg = using1S(lg(7), index11)
            Else
                msg = using1S(lg(8), index11)
                answer = MsgBoxStyle.DefaultButton2
            End If
        End If
        '
        If MsgBox1(msg, answer Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then Exit Sub
        '
        MousePointer = 11 ' Hourglass
        '
        Do While True
            ' Each pass handles SelectedItems(0) and removes that item on success, so the
            ' selection shrinks until this exit is taken.
            If lvTempRechte.SelectCount = 0 Then Exit Do
            ListItm = lvTempRechte.SelectedItems(0)
            ListItminfo = False
            'read the data in the list item
            ListItemTag = CStr(ListItm.Tag)
            ' Positions follow the Tag layout written in Get_TempRechte; LfdNr is taken from
            ' position 18 to the end, so it may have any number of digits.
            StammMndt = valI(Mid(ListItemTag, 1, 4))
            DeviceMndt = valI(Mid(ListItemTag, 6, 4))
            StammTempRechteZuvor = valI(Mid(ListItemTag, 11, 2))
            SelectedItmTempGuVonAktivieren = Mid(ListItemTag, 14, 1)
            SelectedItmTempGuBisDeaktivieren = Mid(ListItemTag, 16, 1)
            ' StammNr, DeviceNr and the from and to texts come from the visible cells, using the
            ' column indexes recorded by the last Get_TempRechte.
            SelectedItmLfdNr = valI(Mid(ListItemTag, 18))
            '
            '++V2.0.48(.NET)
            ' Read the data directly off the list
            '
            SelectedItmStammNr = valI(ListItm.SubItems.Item(StammNrCol).Text)
            '
            SelectedItmDeviceNr = valI(ListItm.SubItems.Item(DeviceNrCol).Text)
            '
            SelectedItmGuVon = ListItm.SubItems.Item(GuVonCol).Text
            '
            SelectedItmGuBis = ListItm.SubItems.Item(GuBisCol).Text
            '
            Select Case SelectedItmTempGuBisDeaktivieren
                ' Restoration is needed only for deactivation flag "1" with activation flag "0".
                ' Deactivation "0" or "2", or activation "1", go straight to the delete. Any other
                ' character stops the whole loop after selecting the offending row alone and
                ' naming the value in a message.
                Case "0"
                    ' nothing to restore
                Case "1"
                    Select Case SelectedItmTempGuVonAktivieren
                        Case "0"
                            ' the previous right has to be restored
                            ListItminfo = True
                        Case "1"
                            ' already executed/scheduled
                        Case Else
                            ' Leaving only the offending row selected shows it to the user;
                            ' DoEvents lets the list repaint before the modal message appears.
                            lvTempRechte.UnSelectAll()
                            ListItm.EnsureVisible()
                            ListItm.Selected = True
                            Application.DoEvents()
                            msg = lg(9) & ": '" & SelectedItmTempGuVonAktivieren & "'" '!!
                            MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                            Exit Do
                    End Select
                Case "2"
                    ' already executed/scheduled
                Case Else
                    lvTempRechte.UnSelectAll()
                    ListItm.EnsureVisible()
                    ListItm.Selected = True
                    Application.DoEvents()
                    msg = lg(9) & ": '" & SelectedItmTempGuBisDeaktivieren & "'" '!!
                    MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                    Exit Do
            End Select
            ' If the restore fails, the loop exits before DeleteTempEntry, so the temporary row
            ' stays in the database and in the list.
            If ListItminfo Then
                '
                ' Restore previous right, iff any:
                '
                If Not ReDoTempEntry(SelectedItmLfdNr, SelectedItmStammNr, _
                        SelectedItmDeviceNr, StammTempRechteZuvor, DeviceMndt) Then Exit Do
            End If
            '
            ' Do the Bew-delete and history recording.
            '
            If Not DeleteTempEntry(SelectedItmLfdNr, SelectedItmStammNr, _
                        SelectedItmDeviceNr, SelectedItmGuVon, SelectedItmGuBis, DeviceMndt) Then Exit Do
            '
            ' delete entry on the screen
            lvTempRechte.ListItems.RemoveAt(ListItm.Index)
            '
        Loop
        '
        '++V1.0.24.prod
        cmdDelete.Enabled = (StammTypUpdateAllOk And lvTempRechte.SelectCount > 0)
        cmdPrint.Enabled = lvTempRechte.ListItems.Count > 0
        ' The status panel is cleared because it may describe a row that has just been removed.
        stb2.Items.Item(0).Text = ".........."
        MousePointer = 0 ' Default
    End Sub

    ''' <summary>
    ''' Ends the application only when not busy; Application.Exit raises FormClosing with reason
    ''' ApplicationExitCall, which that handler lets through.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If MousePointer <> 0 Then ' Default
            Beep()
            Exit Sub
        End If
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Creates new temporary rights through two dialogs: selectF picks a Stamm type, and rechtselF
    ''' takes over with that type. When rechtselF reports OK, the list is refreshed; cancelling
    ''' either dialog or a lookup error resets the cursor at END_ERR.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        ' This local Boolean shadows the VB Err object inside this method and receives the error
        ' outputs of the lookups.
        Dim Err As Boolean
        '
        Dim i As Integer
        Dim ListItm As System.Windows.Forms.ListViewItem
        Dim f As Boolean
        Dim StammTypName As String
        Dim StammTypNr As String
        '
        If MousePointer <> 0 Then  ' Default
            Beep()
            Exit Sub
        End If
        MousePointer = 11 ' Hourglass
        lvTempRechte.UnSelectAll()
        stb2.Items.Item(0).Text = ".........."
        '--------------------------------------------
        'get the new StammTyp from the form SELECTF
        '--------------------------------------------
        StammTypNr = "" : StammTypName = ""
        ' The Stamm type is chosen only when rechtselF is not already loaded; otherwise StammTypNr
        ' and StammTypName keep the values set on the line above.
        If Not rechtselF_loaded Then
            With selectF
                .Text = lg(10) & " ..."
                .lblSelect.Text = lg(11)
                .lvSelect.Clear(True)
                .lvSelect.ColumnHeaders.Add(lg(12))
                .lvSelect.ColumnHeaders.Add(lg(13), CPixelsX(1725))
                .lvSelect.FullRowSelect = True
                .lvSelect.MultiSelect = False
                .lvSelect.FitColumnWidth1(1, 1200)
            End With
            Dim StammTyp As String, StammTypNr_1 As Integer, StammTypDesc As String, s As String
            If BUT_VERSION Then
                ' Image index used for every entry of the selection list.
                StammTypNr_1 = 20
            Else
                StammTypNr_1 = 5
            End If
            ' Checks Stamm types "00" to "04"; "00" is listed even when StammTyp_Exists reports
            ' False. An error from either lookup jumps to END_ERR.
            For i = 0 To 4
                StammTyp = str0(i, 2)
                f = StammTyp_Exists(StammTyp, Err)
                If Err Then GoTo END_ERR
                If f Or i = 0 Then
                    s = using1S("where StammTyp='#'", StammTyp)
                    StammTypDesc = Get_Field("quadalin.Stamm_Typen", "Beschreibung", s, Err)
                    If Err Then GoTo END_ERR
                    ' Only the first "&" in the description is removed, because the count argument
                    ' is 1.
                    StammTypDesc = Replace(StammTypDesc, "&", "", 1, 1, CompareMethod.Text)
                    s = using1I("styp-#", i)
                    ListItm = selectF.lvSelect.ListItems.Add(s, StammTypDesc, StammTypNr_1)
                    ListItm.SubItems.Add(StammTyp)
                End If
            Next i
            With selectF.lvSelect
                ' With a single listed type, it is taken directly and the dialog is not shown.
                If .ListItems.Count = 1 Then
                    StammTypName = .ListItems.Item(0).Text
                    StammTypNr = .ListItems.Item(0).SubItems.Item(1).Text
                Else
                    selectF.ShowDialog()
                    pause(100)    ' important!
                    '
                    If selectF.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                        GoTo END_ERR
                    End If
                    'take the selected item
                    With selectF.lvSelect
                        ' MultiSelect is off, so at most one item is selected, and the first one
                        ' found is taken.
                        For i = 1 To .ListItems.Count()
                            If .ListItems(i - 1).Selected Then
                                StammTypName = .ListItems(i - 1).Text
                                StammTypNr = .ListItems(i - 1).SubItems(1).Text
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End With
        End If
        '
        rechtselF.Set_StammTyp(valI(StammTypNr), StammTypName)
        rechtselF.Tag = "cancel"  '++V2.0.19
        rechtselF.ShowDialog()
        If rechtselF.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The cursor is reset before the refresh because cmdRefresh_Click beeps and returns
            ' while MousePointer is not 0.
            MousePointer = 0 ' Default
            cmdRefresh_Click(cmdRefresh, New System.EventArgs())
            Exit Sub
        End If
END_ERR: '========
        ' Reached on cancel, on lookup errors and when rechtselF closes without OK.
        MousePointer = 0 ' Default
    End Sub

    ''' <summary>
    ''' Holding Ctrl while clicking skips printer selection and passes PrintSetupDefault as True;
    ''' otherwise a cancelled printer selection ends the command. The title lg(14) in upper case and
    ''' the form's Tag, set in temprechteF_Load, go to Print_ListView_lv.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        If MousePointer <> 0 Then ' Default
            Beep()
            Exit Sub
        End If
        Dim PrintSetupDefault As Boolean
        Dim Selected_Printer As Boolean
        '
        PrintSetupDefault = SpecialKeyPressed(System.Windows.Forms.Keys.ControlKey)
        If Not PrintSetupDefault Then
            '
            MousePointer = 11 ' Hourglass
            '
            Selected_Printer = Select_Printer()
            '
            MousePointer = 0 ' Default
            If Not Selected_Printer Then Exit Sub
        End If
        '
        Dim TempDevice As String = "tmprecht.$$$"
        '++V2.0.e
        Call Print_ListView_lv(Me, lvTempRechte, UCase(lg(14)), CStr(Tag), TempDevice, PrintSetupDefault)    '++V2.0.a
    End Sub

    ''' <summary>
    ''' Reloads the list while keeping the selection. The LfdNr of each unselected row goes into
    ''' lstTemp, as both text and item data, and Get_TempRechte(True) then selects every reloaded
    ''' row not found there. cmdDelete_Click and cmdNew_Click reuse this handler, so it must keep
    ''' working when called directly.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefresh.Click
        '
        'remember the entries that are not selected in the Temp-list
        '
        If MousePointer <> 0 Then  ' Default
            Beep()
            Exit Sub
        End If
        MousePointer = 11 ' Hourglass
        lstTemp.Items.Clear()
        Dim lvIndex As Integer
        Dim ItmDAta As String
        Dim LfdNr As Integer
        For lvIndex = 1 To lvTempRechte.ListItems().Count
            If Not lvTempRechte.ListItems().Item(lvIndex - 1).Selected Then
                ItmDAta = CStr(lvTempRechte.ListItems().Item(lvIndex - 1).Tag)
                ' LfdNr is read from Tag position 18 onward, matching the layout written in
                ' Get_TempRechte.
                LfdNr = valI(Mid(ItmDAta, 18))
                lstTemp.Items.Insert(0, CStr(LfdNr))
                SetItemData(lstTemp, 0, LfdNr)
            End If
        Next lvIndex
        '
        'reload the list
        Call Get_TempRechte(True)
        '
        '++V1.0.24.prod
        cmdDelete.Enabled = (StammTypUpdateAllOk And lvTempRechte.SelectCount > 0)
        MousePointer = 0 ' Default
    End Sub

    ''' <summary>
    ''' Prepares the form before the first data load. It sets the window title from the configured
    ''' customer name and the database flags, reads the column labels and lookup tables, checks the
    ''' user, and builds the list columns, the context menu and the saved sizes. Any failed step
    ''' jumps to END_ERR, which ends the application.
    ''' </summary>
    Private Sub temprechteF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------
        'display the list of temporary rights
        '
        Dim Err As Boolean
        Dim Name As String
        Dim wert As Integer
        Dim s As String
        Dim ColWidth As Integer
        '
        Name = Get_Field("quadalin.ELS_Config", "Kunden_Name", "", Err)
        If Err Then GoTo END_ERR
        ' Tag holds the customer name for printing; in Mandant mode it becomes "name [Mandant]"
        ' further down.
        Tag = Name
        s = ""
        If USE_MSSQL Then
            s = "MSSQL - "
        End If
        ' If both database flags are set, the FBSQL prefix wins because it is assigned last.
        If USE_FBSQL Then
            s = "FBSQL - "
        End If
        Text = AppTitle & " - " & s & Name & using1S(" [#]", bediener)  '++V2.0.43(.NET)

        '++1.0010
        karte = Read_VarConfig("C1", Err)
        If Err Then GoTo END_ERR
        ' karte and leser become the headers of the card and reader columns; the lg texts are used
        ' when the configuration value is empty.
        If karte = "" Then karte = lg(15) 'Kartenname
        '
        leser = Read_VarConfig("C2", Err)
        If Err Then GoTo END_ERR
        If leser = "" Then leser = lg(16) 'Lesername
        '
        wert = valI(Read_VarConfig("I6", Err))
        If Err Then GoTo END_ERR
        ' XXX_PRO_SELTAVAN is given the same value as PTG_AVAILABLE, which is True when the
        ' configured number is above 0.
        PTG_AVAILABLE = (wert > 0)
        XXX_PRO_SELTAVAN = PTG_AVAILABLE
        '
        'Read the device types table
        If Not Read_DeviceTypes() Then GoTo END_ERR
        'Read the transponder types table
        If Not Read_TrspTypes() Then GoTo END_ERR
        '
        '------------------------------------------------------
        '++V1.0.21
        DB_I8Version = valI(Read_VarConfig("I8", Err))
        If Err Then GoTo END_ERR
        'Get the Admin-Permission of the user from the Database
        UserIsDBA = Get_User_DBAauth(bediener, Err)
        If Err Then GoTo END_ERR
        ' A user rejected by Check_User ends the application like any other failed step.
        If Not Check_User(bediener) Then GoTo END_ERR
        '
        '++V1.6
        '--------------
        If MANDANTEN_VERSION Then
            s = using2S("[#] #", mandant.MandantDesc, Text)
            Text = s
            Tag = using2S("# [#]", Name, mandant.MandantDesc)  '++V2.0.29
        End If
        mEdit_Delete.Text = lg(17)
        mEdit_Props.Text = lg(18)
        mEdit_New.Text = lg(19)
        mEdit_Refresh.Text = lg(20)
        lvTempRechte.SmallIcons = imgSmallIcons
        ' The header order must match the SubItem order built in Get_TempRechte, including the
        ' optional Mandant column after Name. Each header's Name is the suffix of the registry key
        ' under which its width is saved and restored.
        With lvTempRechte.ColumnHeaders
            ''index = 1: KartenName, und Vorname
            .Add(lg(21), CPixelsX(1800))
            .Item(.Count - 1).Name = "Name"
            ''index = 2: Mandant
            If ShowMandant Then
                .Add(lg(22), CPixelsX(685), HorizontalAlignment.Center)
                .Item(.Count - 1).Name = "Mandant"
            End If
            ''StammNr
            .Add(lg(23), CPixelsX(840), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "S_ID"
            ''Card
            .Add(karte, CPixelsX(900), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "Card"
            ''Description
            .Add(lg(24), CPixelsX(1800))
            .Item(.Count - 1).Name = "Description"
            ''DeviceTyp
            .Add(lg(25), CPixelsX(660), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "DeviceType"
            ''DeviceNr
            .Add(lg(26), CPixelsX(765), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "D_ID"
            ''LeserNr
            .Add(leser, CPixelsX(900), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "Reader"
            ''Timezone
            .Add(lg(27), CPixelsX(900), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "Timezone"
            ''Gültig von
            .Add(lg(28), CPixelsX(1800))
            .Item(.Count - 1).Name = "ValidFrom"
            ''Gültig bis
            .Add(lg(29), CPixelsX(1800))
            .Item(.Count - 1).Name = "ValidTo"
            ''Status
            .Add(lg(30), CPixelsX(675), HorizontalAlignment.Center)
            .Item(.Count - 1).Name = "Status"
            ''Erstellt am
            .Add(lg(31), CPixelsX(1545))
            .Item(.Count - 1).Name = "CreatedDate"
            ''Erstellt von
            .Add(lg(32), CPixelsX(1500))
            .Item(.Count - 1).Name = "CreatedBy"
            ''Letzte Aenderung am
            .Add(lg(33), CPixelsX(1545))
            .Item(.Count - 1).Name = "ChangedDate"
            ''Letzte Aenderung von
            .Add(lg(34), CPixelsX(1500))
            .Item(.Count - 1).Name = "ChangedBy"
        End With
        cmStrip.Items.Add(mEdit_Delete)
        cmStrip.Items.Add(mEdit_Props)
        cmStrip.Items.Add(mEdit_New)
        cmStrip.Items.Add(mEdit_x1)
        cmStrip.Items.Add(mEdit_Refresh)
        lvTempRechte.ContextMenuStrip = cmStrip

        'size the window
        Me.Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "Width", CStr(CTwipsX(Me.Width)))))
        Me.Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "Height", CStr(CTwipsY(Me.Height)))))

        'center the window
        CenterForm(Me, Nothing)

        With lvTempRechte   'the access rights List
            .Left = 2
            .Top = 4
            .FullRowSelect = True
            .MultiSelect = True
            Dim j As Integer
            For j = 1 To .ColumnHeaders.Count()
                'restore the width of each column
                ColWidth = CInt(GetSetting(AppTitle, "Settings", "ColWidth1_" & .ColumnHeaders(j - 1).Name, CStr(CTwipsX(.ColumnHeaders(j - 1).Width))))
                ' Restored column widths below 600 twips are raised to 600, so a column shrunk to
                ' nothing stays reachable.
                If ColWidth < 600 Then ColWidth = 600
                .ColumnHeaders(j - 1).Width = CPixelsX(ColWidth)
            Next j
        End With
        'button captions
        cmdDelete.Text = "&" & lg(17)
        cmdNew.Text = "&" & lg(19)
        cmdRefresh.Text = "&" & lg(20)
        cmdPrint.Text = "&" & lg(35)
        cmdEsc.Text = lg(36)
        cmdDelete.Enabled = False
        cmdPrint.Enabled = False
        '++V1.0.14
        If GetSetting(AppTitle, "Settings", "WindowState", CStr(0)) = CStr(2) Then
            '
            Me.WindowState = FormWindowState.Maximized
            '
        End If
        ' Showing the form before the first read makes the window and its hourglass cursor visible
        ' while the list loads.
        Me.Show()
        'populate the lvTempRechte-list
        MousePointer = 11 ' Hourglass
        pause(100)
        ' The result is not checked; failures inside the load leave an empty list rather than
        ' ending the application.
        Get_TempRechte(False)
        '
        MousePointer = 0 ' Default
        Exit Sub
        '
END_ERR: '========
        ' Ending through Application.Exit raises FormClosing with reason ApplicationExitCall, so
        ' the cleanup runs even though MousePointer may be 11.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Cancels closing while busy unless the close comes from Application.Exit. It then disconnects
    ''' the database, unloads the helper dialogs, saves the window and column sizes and clears the
    ''' list.
    ''' </summary>
    Private Sub temprechteF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '------------------------------------------------------
        'store the window and column sizes
        '
        Dim i As Integer
        '
        If eventArgs.CloseReason = CloseReason.ApplicationExitCall Then
            'allowed
        ElseIf MousePointer <> 0 Then
            eventArgs.Cancel = True
            Exit Sub
        End If
        DisconnectQuadalin()
        Stop_els5db()
        If selectF_loaded Then selectF.Unload()
        '++V1.0.22
        If rechtselF_loaded Then rechtselF.Unload()
        With Me
            ' Width and height are saved only in the normal state, so a maximized or minimized
            ' size never replaces the stored normal size. A minimized window is stored as state 0,
            ' so only a maximized window is restored as maximized by temprechteF_Load.
            If .WindowState = FormWindowState.Normal Then
                SaveSetting(AppTitle, "Settings", "Width", CStr(CTwipsX(.Width)))
                SaveSetting(AppTitle, "Settings", "Height", CStr(CTwipsY(.Height)))
                SaveSetting(AppTitle, "Settings", "WindowState", CStr(0))
            ElseIf .WindowState = FormWindowState.Minimized Then
                SaveSetting(AppTitle, "Settings", "WindowState", CStr(0))
            ElseIf .WindowState = FormWindowState.Maximized Then
                SaveSetting(AppTitle, "Settings", "WindowState", CStr(2))
            End If
        End With
        With lvTempRechte
            ' Column widths are stored under the same "ColWidth1_" plus header Name keys that
            ' temprechteF_Load reads.
            For i = 1 To .ColumnHeaders().Count()
                'store the width of each column of the list
                SaveSetting(AppTitle, "Settings", "ColWidth1_" & .ColumnHeaders(i - 1).Name, CStr(CTwipsX(.ColumnHeaders(i - 1).Width)))
            Next i
            .Clear(True)
        End With
        UnloadFindLVForm(f1)
        lstTemp.Items.Clear()
    End Sub

    ''' <summary>
    ''' Lays out the form in twips. The list fills the client area above a button row, Refresh is
    ''' centred, New and Delete are stepped to its left and Print and Esc to its right, each with
    ''' 150-twip gaps.
    ''' </summary>
    Private Sub temprechteF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        '------------------------------------------------------
        ' arrange the list and the buttons
        '
        Dim neuebreite As Integer
        Dim PosLeft As Integer, PosTop As Integer
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        On Error Resume Next
        'minimum size
        If CTwipsX(Me.Width) < 8300 Then Me.Width = CPixelsX(8300)
        If CTwipsY(Me.Height) < 4500 Then Me.Height = CPixelsY(4500)
        'list sizing
        With lvTempRechte
            ' The list keeps a 30-twip right margin, and its height leaves room for the status bar
            ' plus 600 twips for the buttons.
            .Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - (CTwipsX(.Left) + 30))
            neuebreite = CTwipsY(Me.ClientRectangle.Height) - (CTwipsY((stb2.Height)) + 90 + 510)
            .Height = CPixelsY(neuebreite)
        End With
        ' The buttons sit 120 twips below the bottom of the list.
        PosTop = neuebreite + 120
        cmdDelete.Top = CPixelsY(PosTop)
        cmdNew.Top = CPixelsY(PosTop)
        cmdRefresh.Top = CPixelsY(PosTop)
        cmdPrint.Top = CPixelsY(PosTop)
        cmdEsc.Top = CPixelsY(PosTop)
        'positioning of the horizontal buttons
        With cmdRefresh
            ' For example, with a client width of 9000 twips and a 1200-twip button, Refresh's
            ' left edge is 4500 - 600 = 3900 twips.
            .Left = CPixelsX(CTwipsX(Me.ClientRectangle.Width) \ 2 - CTwipsX(cmdRefresh.Width) \ 2)
        End With
        PosLeft = CTwipsX(cmdRefresh.Left) - (CTwipsX(cmdNew.Width) + 150)
        cmdNew.Left = CPixelsX(PosLeft)
        PosLeft = CTwipsX(cmdNew.Left) - (CTwipsX(cmdDelete.Width) + 150)
        cmdDelete.Left = CPixelsX(PosLeft)
        PosLeft = CTwipsX(cmdRefresh.Left) + (CTwipsX(cmdRefresh.Width) + 150)
        cmdPrint.Left = CPixelsX(PosLeft)
        PosLeft = CTwipsX(cmdPrint.Left) + (CTwipsX(cmdPrint.Width) + 150)
        cmdEsc.Left = CPixelsX(PosLeft)
    End Sub

    Private Sub temprechteF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

    ''' <summary>
    ''' Updates Delete enabling. For exactly one selected row it shows the card name, the reader
    ''' name, a long status text and the time-zone cell in the status bar; otherwise it shows dots.
    ''' </summary>
    Private Sub lvTempRechte_ClickX() Handles lvTempRechte.ClickX
        cmdDelete.Enabled = (StammTypUpdateAllOk And lvTempRechte.SelectCount > 0)
        ' StatusCol is still 0 when no row has been loaded since the form started, so the cell
        ' lookups below would be meaningless.
        If StatusCol = 0 Or lvTempRechte.SelectCount = 0 Then
            stb2.Items.Item(0).Text = ".........."
            Exit Sub
        ElseIf lvTempRechte.SelectCount > 1 Then
            stb2.Items.Item(0).Text = ".........."
            Exit Sub
        End If
        '
        ' display the details of the selected entry
        Dim ListItm As ListViewItem
        ListItm = lvTempRechte.SelectedItem
        If ListItm Is Nothing Then
            stb2.Items.Item(0).Text = ".........."
            Exit Sub
        End If
        Dim a As Integer
        '
        Dim KartName As String, LeserName As String
        a = valI(ListItm.SubItems.Item(StammNrCol).Text)
        KartName = Get_KartenName20(a)
        a = valI(ListItm.SubItems.Item(DeviceNrCol).Text)
        LeserName = Get_LeserName20(a)

        Dim StateReport As String
        ' The status symbols written by Get_TempRechte map to longer texts, and lg(3) matches
        ' because that same text was written to the cell. The lock and end texts lg(1) and lg(2),
        ' and any other text, are shown unchanged.
        Select Case ListItm.SubItems.Item(StatusCol).Text
            Case "....."
                StateReport = lg(37)
            Case "---"
                StateReport = lg(38)
            Case lg(3)
                StateReport = lg(39)
            Case "<!>"
                StateReport = lg(40)
            Case "<?>"
                StateReport = lg(9)
            Case Else
                StateReport = ListItm.SubItems.Item(StatusCol).Text
        End Select
        stb2.Items.Item(0).Text = KartName & " - " & LeserName & " - " & StateReport & ". (" & lg(27) & ": " & ListItm.SubItems.Item(ZzoneNrCol).Text & ")"
    End Sub

    ''' <summary>
    ''' Passes the search to Find_lv with the shared f1 dialog; setting findlvF_loaded tells the
    ''' list control that the dialog exists.
    ''' </summary>
    Private Sub lvTempRechte_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvTempRechte.xStartFind
        Find_lv(Me, f1, lvTempRechte, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' Each menu handler only records the action and starts a 10 ms timer; the action itself runs
    ''' in Timer1_Tick after this click handler has returned.
    ''' </summary>
    Public Sub mEdit_Delete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Delete.Click
        MenuAction = Edit_Delete
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub mEdit_Props_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Props.Click
        MenuAction = Edit_Props
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub mEdit_New_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_New.Click
        MenuAction = Edit_New
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub mEdit_refresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Refresh.Click
        MenuAction = Edit_Refresh
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    '********************************************************
    '    execute the selected menu action
    '********************************************************
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' The timer is disabled first, so each menu click runs its action once; the busy checks
        ' inside the called handlers still apply.
        Timer1.Enabled = False
        Select Case MenuAction
            Case Edit_Delete
                cmdDelete_Click(cmdDelete, New System.EventArgs())
                '++V1.0.4
            Case Edit_New
                cmdNew_Click(cmdNew, New System.EventArgs())
            Case Edit_Refresh
                cmdRefresh_Click(cmdRefresh, New System.EventArgs())
            Case Else
                Beep()
        End Select
    End Sub

    ''' <summary>
    ''' The Delete menu item is enabled by the same rule as the Delete button, checked each time the
    ''' menu opens.
    ''' </summary>
    Private Sub cmStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmStrip.Opening
        mEdit_Delete.Enabled = (StammTypUpdateAllOk And lvTempRechte.SelectCount > 0)
    End Sub
End Class
