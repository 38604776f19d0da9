' A search dialog that finds person records by a chosen field and text, lists them, and lets the
' caller read the picked rows through Tag and DialogResult. Load fills the field combo once per
' form instance. Shown reads the mode the caller put in Tag: time evaluation, single select, or a
' reopen after OK. cmdOk_Click either accepts the selection or runs SearchStamm, which builds the
' SQL where clause, fills lstFound and tries to re-select the record chosen last time. Closing
' with X is deferred through a timer so that the form unloads itself afterwards.
Option Compare Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class searchstammF
    Inherits System.Windows.Forms.Form
#Region "Automatic Unload when Closing with X"
    ''' <summary>
    ''' Closing with X does not unload directly: FormClosing starts this timer, and its tick calls
    ''' Unload, which closes again in ulUnload mode so the timer is not restarted.
    ''' </summary>
    Private WithEvents UnloadTimer As New Timer
    ''' <summary>
    ''' Records why the form is closing; only ulUser makes FormClosing start the unload timer.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private Sub StartUnloadTimer()
        ' A short delay that lets the current close finish before Unload closes the form again.
        UnloadTimer.Interval = 40 ' ms
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    ''' <summary>
    ''' The mode is set before Close so that FormClosing sees ulUnload and does not defer a second
    ''' time.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
#End Region
    ' The person types are the rows of xFeld (one menu item of els5F.mStamm_Typen each).
    Private ReadOnly MaxTypes As Integer = UBound(xFeld, 1) + 1
    ''' <summary>
    ''' An extra SQL condition set by the caller through SearchFilter and ANDed into every search;
    ''' FormClosing clears it, so it has to be set again before each showing.
    ''' </summary>
    Private AddToWhere As String = ""
    ''' <summary>
    ''' Text that Shown places in the title with Format2; it is cleared on closing together with the
    ''' filter.
    ''' </summary>
    Private AddToWhereInfo As String = ""
    Private FormMousePtr As Integer
    ''' <summary>
    ''' LastItemData and LastListIndex keep the previous OK selection, so the next search can
    ''' re-select the same record or at least the same position; cmdOk_Click resets both to 0 after
    ''' each search.
    ''' </summary>
    Private LastItemData As Integer
    Private LastListIndex As Integer
    ''' <summary>
    ''' Set in Shown when Tag is "Key_Zeitausw"; it limits searches to rows with ZE_Buchung_Ok=1.
    ''' </summary>
    Private IsZeitausw As Boolean
    ''' <summary>
    ''' Maps the pointer codes 0, 11 and 13 to the default, wait and app-starting cursors; any other
    ''' value raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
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
    Public Property SearchFilter() As String
        Get
            Return AddToWhere
        End Get
        Set(ByVal Value As String)
            AddToWhere = Value
        End Set
    End Property
    Public Property SearchFilterInfo() As String
        Get
            Return AddToWhereInfo
        End Get
        Set(ByVal Value As String)
            AddToWhereInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing if the list is already empty; otherwise it also resets the found caption and
    ''' the OK text (through lstFound_ClickX) and disables select-all.
    ''' </summary>
    Public Sub ClearFoundList()
        If lstFound.Items.Count > 0 Then
            lstFound.Items.Clear()
            lstFound_ClickX()
            frmFound.Text = ""
            cmdSetAll.Enabled = False
        End If
    End Sub
#Region "Search"
    ''' <summary>
    ''' Returns False when no search field is chosen, when HasAnyZkNrAlpha is reported, or when the
    ''' read fails; otherwise it fills lst and returns True. Combo indexes 0–4 are the fixed columns
    ''' added in Load, and higher indexes are per-type fields.
    ''' </summary>
    Private Function SearchStamm(ByVal s As String, ByVal lst As cyvilor.ctrl_lst) As Boolean
        Dim oContents(,) As String, a, aa, field, sFeldnameShort, sFeld, sFeldWhere As String
        Dim iFields, j, x, iSearchIndex, iFound, iStammNr As Integer, LastFound, CancelSearch, HasAnyZkNrAlpha As Boolean
        Dim TypCount As Integer
        Dim sort As String = ""
        frmFound.Text = "" ' ShowFoundCount
        lst.Items.Clear()
        lstFound_ClickX()
        cmdSetAll.Enabled = False
        pause(100)
        iSearchIndex = cb1.ListIndex  ' index in searchcombo 
        If iSearchIndex = -1 Then Exit Function
        ' Empty search text becomes the bare wildcard, so every record of the selected types
        ' matches.
        If s = "" Then s = "%"
        field = "quadalin.Stamms"
        TypCount = clsTrspndr.Get_StammTypCount("", HasAnyZkNrAlpha)
        If HasAnyZkNrAlpha Then Exit Function
        Select Case iSearchIndex
            Case 0, 1, 2, 3, 4 'stammname, nachname, personalnr, extension participation, cardnr
                iFields = 5
                sFeldnameShort = "StammNr,StammTyp,Name,Vorname,KartenNr" ' Felderliste für Select
                sFeldWhere = "where stammtyp in (" & StammtypenSelect & ")"
                If iSearchIndex = 0 Then
                    sFeldWhere = sFeldWhere & " and upper(name) like "
                    sFeldWhere = sFeldWhere & SQLAppendWildCard(UCase(s))
                    sort = "order by name,vorname"
                ElseIf iSearchIndex = 1 Then
                    sFeldWhere = sFeldWhere & " and not (vorname='') and upper(vorname) like "
                    sFeldWhere = sFeldWhere & SQLAppendWildCard(UCase(s))
                    sort = "order by vorname,name"
                ElseIf iSearchIndex = 2 Then
                    ' Numeric text is compared exactly against StammNr and no sort is set; any
                    ' other text is matched as a pattern and sorted by StammNr.
                    If IsNumeric(s) Then
                        sFeldWhere = sFeldWhere + " and StammNr=" + s
                    Else
                        sFeldWhere = sFeldWhere & " and StammNr like "
                        sFeldWhere = sFeldWhere & SQLAppendWildCard(s)
                        sort = "order by StammNr"
                    End If
                ElseIf iSearchIndex = 3 Then
                    sFeldWhere += " and ExtensionParticipation = "
                    ' For this field the text box is hidden (see Cb1_SelectedValueChanged), so the
                    ' checkbox alone chooses 1 or 0.
                    If CheckBox1.Checked Then sFeldWhere += "1" Else sFeldWhere += "0"
                    sort = "order by vorname,name"
                Else
                    If IsNumeric(s) Then
                        sFeldWhere = sFeldWhere + " and KartenNr=" + AddHk(s)
                    Else
                        sFeldWhere = sFeldWhere & " and upper(KartenNr) like "
                        sFeldWhere = sFeldWhere & SQLAppendWildCard(UCase(s))
                        ' Sorting by length first puts shorter card numbers ahead, so "9" comes
                        ' before "10". Only the name of the length function differs between the
                        ' databases.
                        If USE_MSSQL Then
                            sort = "order by len(KartenNr),KartenNr"
                        ElseIf USE_FBSQL Then
                            sort = "order by strlen(KartenNr),KartenNr"
                        Else
                            sort = "order by length(KartenNr),KartenNr"
                        End If
                    End If
                End If
            ' A per-type field: its combo item data holds the type row in the first two digits and
            ' the field number in the last two, as encoded in Load. For example, row 3 field 2 is
            ' stored as 0302 and read back as StammTyp '03' and Feld2.
            Case Else
                iFields = 6
                aa = str0(VB6.GetItemData(cb1, iSearchIndex), 4)
                a = "'" + Microsoft.VisualBasic.Strings.Left(aa, 2) + "'"
                sFeld = "Feld" + CStr(Val(Microsoft.VisualBasic.Strings.Right(aa, 2)))
                sFeldnameShort = "StammNr,StammTyp,Name,Vorname,KartenNr," + sFeld ' Felder für Select
                sort = "order by " + sFeld + ",Name,Vorname" ' Zusützlich sortieren nach Name Vorname
                sFeldWhere = "where StammTyp in (" & a & ")"
                If IsNumeric(s) Then
                    sFeldWhere = sFeldWhere + " and " + sFeld + "=" + AddHk(s)
                Else
                    ' Fills both # placeholders with the field name, which excludes empty values
                    ' before the pattern match.
                    sFeldWhere = sFeldWhere & using2S(" and not (#='') and upper(#) like ", sFeld, sFeld)
                    sFeldWhere = sFeldWhere & SQLAppendWildCard(UCase(s))
                End If
        End Select
        ' Both restrictions are appended after the field condition, so they hold for every search
        ' field.
        If IsZeitausw Then sFeldWhere = sFeldWhere + " and ZE_Buchung_Ok=1"
        If AddToWhere <> "" Then sFeldWhere = sFeldWhere & " and " + AddToWhere

        ' einfache Karten werden von den Statistiken und Kartenausgabe nicht angezeigt, ebenso G1,G2,G3 Karten
        ' NOTE: Siehe auch SearchStamm in Form S_Suchen -> synchronisieren
        sFeldWhere = sFeldWhere & using1S(" and not (Transpondertyp='#')", "F2") ' F2=AsStamm  
        ' card type                name 
        ' -----------------------------
        ' einfache GL-/Code-Karte   "F2"
        ' einfache Chipkarte        "A7"
        ' G1 Karten                 "F3"
        ' G2 Karten                 "F4"
        ' G3 Karten                 "F5"

        ReDim oContents(MaxI(TypCount, 1), iFields)
        CheckMandant = True
        ' On success oContents holds rows 1 to iFound, with columns 1 to iFields in the order of
        ' sFeldnameShort: StammNr, StammTyp, Name, Vorname, KartenNr and, for per-type fields, the
        ' field value.
        If Not ReadXRowsXFields(field, sFeldnameShort, sFeldWhere, sort, iFields, TypCount, oContents, 100, iFound, CancelSearch, 0, 0) Then
            oContents = Nothing
            Exit Function
        End If
        For x = 1 To iFound
            iStammNr = valI(oContents(x, 1), False)
            ' The leading part of each line is the searched value, so the list reads in the same
            ' order as the SQL sort; for case 1 the first name comes first.
            Select Case cb1.ListIndex ' index in searchcombo   
                Case 0 'stammname
                    a = NameVorname(oContents(x, 3), oContents(x, 4)) + " - " + KartenName(iStammNr, oContents(x, 5), "")
                Case 1 'nachname
                    a = oContents(x, 4) + " " + oContents(x, 3) + " - " + KartenName(iStammNr, oContents(x, 5), "")
                Case 2 'personalnr
                    a = CStr(oContents(x, 1)) + " - " + NameVorname(oContents(x, 3), oContents(x, 4))
                    If oContents(x, 5) <> "" Then a = a + " - [" + karte + ": " + oContents(x, 5) + "]"
                Case 3 'extension participation
                    a = oContents(x, 5) + " - " + NameVorname(oContents(x, 3), oContents(x, 4)) + " - [" + LG(359) + ": " + CStr(oContents(x, 1)) + "]"
                Case 4 'cardnr
                    a = oContents(x, 5) + " - " + NameVorname(oContents(x, 3), oContents(x, 4)) + " - [" + LG(359) + ": " + CStr(oContents(x, 1)) + "]"
                Case Else 'feld
                    a = CStr(oContents(x, 6)) + " - " + NameVorname(oContents(x, 3), oContents(x, 4)) + " - " + KartenName(iStammNr, oContents(x, 5), "")
            End Select
            j = lst.Items.Add(a)
            ' Item data joins the record number and the type into one integer; the same value is
            ' what Shown stores in LastItemData.
            VB6.SetItemData(lst, j, valI(str0S(oContents(x, 1), 6) + str0S(oContents(x, 2), 2), False))
            ' Only the first row whose item data equals the previous selection becomes the row to
            ' select.
            If Not LastFound Then
                If VB6.GetItemData(lst, j) = LastItemData Then
                    iSearchIndex = j
                    LastFound = True
                End If
            End If
        Next
        ' A single hit is selected outright. With several hits the previous record is used, or
        ' else the previous index clamped to the last row: LastListIndex 7 with 4 rows gives 3.
        ' That row is scrolled into view with up to five rows above it and then unselected again.
        If lst.Items.Count > 0 Then
            If lst.Items.Count = 1 Then
                lst.SelectedIndex = 0
                lst.SetSelected(0, True)
            Else
                If LastFound = False Then
                    iSearchIndex = MinI(LastListIndex, lst.Items.Count - 1)
                End If
                lst.SelectedIndex = iSearchIndex 'CreateIndex
                lst.TopIndex = MaxI(iSearchIndex - 5, 0)
                lst.SetSelected(lst.SelectedIndex, False)
                cmdSetAll.Enabled = True
            End If
        End If
        oContents = Nothing
        ' Selecting the whole search text lets the next keystroke replace it.
        txt1(0).SelectionStart = 0
        txt1(0).SelectionLength = Len(txt1.Item(0).Text)
        SearchStamm = True
    End Function
#End Region
    ''' <summary>
    ''' A different search field makes the current results meaningless, so they are discarded.
    ''' </summary>
    Private Sub cb1_ClickX() Handles cb1.ClickX
        ClearFoundList()
    End Sub
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' The caller reads Tag and DialogResult; "cancel" here matches the default that Shown
        ' sets.
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' The same button accepts when something is selected and searches when nothing is.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click ' Suchen or OK
        ' Liste selektiert -> OK ausführen 
        If lstFound.SelectedItems.Count > 0 Then
            Me.Tag = "ok"
            UnloadMode = UnloadModeEnum.ulOk
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Exit Sub
        End If

        ' keine Liste selektiert -> Suche ausführen 
        MousePointer = 11
        xSetFocus(txt1(0), False)
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
        ' The text box is set to the checked text, so it shows exactly what was searched for.
        Dim a As String = CheckSql(txt1.Item(0).Text, True)
        txt1.Item(0).Text() = a
        If SearchStamm(a, lstFound) Then
            frmFound.Text = using1I(LG(579), lstFound.Items.Count)
        Else
            BeepZ()
        End If
        cmdEsc.Enabled = True
        cmdOk.Enabled = True
        MousePointer = 0
        ' The remembered selection is only used by the first search after a reopen.
        LastItemData = 0
        LastListIndex = 0
    End Sub
    Private Sub cmdSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click
        Dim i As Integer
        ' SetOrClear suppresses the per-item ClickX work while the list is hidden; lstFound_ClickX
        ' is run once at the end instead.
        SetOrClear = True
        With lstFound
            .Visible = False
            For i = 0 To .Items.Count - 1
                If Not .GetSelected(i) Then ' GetSelected ist sehr langsam
                    .SetSelected(i, True)
                End If
            Next
            .Visible = True
        End With
        SetOrClear = False
        lstFound_ClickX()
        xSetFocus(cmdOk, False)
    End Sub
    Private Sub searchstammF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.F1 ' Show help
                    ' F1 without modifier keys opens help context 5610.
                    els5F.ShowHelpContextID(5610)
            End Select
        End If
    End Sub
    Private Sub searchstammF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Static, so the value survives between showings; the list is cleared whenever the mode
        ' switches between time evaluation and normal search, so results from the other mode are
        ' not left in the list.
        Static ZeitauswSearchLoaded As Boolean
        Me.Text = ELS5_INFO + Format2(LG(580), AddToWhereInfo)
        CheckBox1.Text = Translation.Translate("Active")
        ' Option Compare Text makes these Tag comparisons case-insensitive.
        IsZeitausw = CStr(Me.Tag) = "Key_Zeitausw"
        If IsZeitausw Then
            Me.Text += " (" + LG(69) + ")"
            If Not ZeitauswSearchLoaded Then ClearFoundList()
            ZeitauswSearchLoaded = True
        Else
            If ZeitauswSearchLoaded Then ClearFoundList()
            ZeitauswSearchLoaded = False
        End If
        Me.Refresh()
        ' Tag is still "ok" when the form is shown again after an OK. The current selection is
        ' remembered and unselected, and the search is run again if nothing is left selected. The
        ' early Exit Sub keeps the previous selection mode.
        If CStr(Me.Tag) = "ok" Then
            With lstFound
                If .Items.Count > 0 AndAlso .SelectedItems.Count > 0 Then
                    LastListIndex = .SelectedIndex
                    LastItemData = VB6.GetItemData(lstFound, .SelectedIndex)
                    .SetSelected(.SelectedIndex, False)
                    If .SelectedItems.Count = 0 Then
                        cmdOk_Click(cmdOk, New System.EventArgs())
                    End If
                    xSetFocus(lstFound, False)
                    ' Resetting Tag makes any later close that does not go through OK count as a
                    ' cancel.
                    Me.Tag = "cancel"
                    Exit Sub
                End If
            End With
        End If

        ' Single-select mode also hides select-all, because selecting all rows makes no sense
        ' there.
        SingleSelectOnly = CStr(Me.Tag) = "singleselect"
        If SingleSelectOnly Then
            lstFound.SelectionMode = System.Windows.Forms.SelectionMode.One
        Else
            lstFound.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        End If
        cmdSetAll.Visible = Not SingleSelectOnly

        Me.Tag = "cancel"
        xSetFocus(txt1(0), False)
        ' Closing with X from here on goes through the unload timer.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub searchstammF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is cleared only in Disposed, so the combo is filled once per form instance even
        ' if Load runs again.
        If Not searchstammF_loaded Then
            searchstammF_loaded = True
            UnloadMode = UnloadModeEnum.ulLoading
            Me.CenterToParent()
            Dim mpr As Integer
            mpr = Select_Trsp_Icon("", False)
            pic.Image = els5F.imgLargeIcons.Images.Item(mpr)
            frmSearch.Text = ""
            frmFound.Text = ""
            lbl1.Item(0).Text = LG(581)
            lbl1.Item(1).Text = LG(582)
            txt1.Item(0).Text = ""
            cmdSetAll.Text = LG(8)
            cmdOk.Text = LG(583)
            cmdEsc.Text = LG(10)

            Dim a, c, x As Integer
            cb1.Items.Add(LG(508)) ' "Name" 
            cb1.Items.Add(LG(509)) ' "Nachname" 
            cb1.Items.Add(LG(522)) ' "Personal-Nr" 
            cb1.Items.Add(Translation.Translate("Extension Participation"))
            cb1.Items.Add(karte)
            With els5F
                ' Each visible and enabled type contributes its fields 1 to 3; when
                ' StammtypenSelectX is above 1, the entry is prefixed with xFeld(a, 4) so that
                ' fields of different types can be told apart.
                For a = 0 To MaxTypes - 1
                    If .mStamm_TypenX_Visible(.mStamm_Typen(a)) AndAlso .mStamm_Typen(a).Enabled Then
                        For x = 1 To 3 ' 14-16 selectable contents
                            If StammtypenSelectX > 1 Then
                                c = cb1.Items.Add(xFeld(a, 4) & " : " & xFeld(a, x))
                            Else
                                c = cb1.Items.Add(xFeld(a, x))
                            End If
                            ' Encodes the type row and the field number, which SearchStamm decodes
                            ' with Left and Right.
                            VB6.SetItemData(cb1, c, valI(str0(a, 2) & str0(x, 2), False))
                        Next x
                    End If
                Next a
            End With
            cb1.ListIndex = 0
        End If
    End Sub
    Private Sub searchstammF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The filter applies to one showing only and must be set again by the caller.
        AddToWhere = ""
        AddToWhereInfo = ""

        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
    End Sub
    Private Sub searchstammF_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Allows the next instance of the form to fill its combo again in Load.
        searchstammF_loaded = False
    End Sub

    ''' <summary>
    ''' SetOrClear is true while selections are changed in bulk, so lstFound_ClickX skips its work
    ''' until the change is done.
    ''' </summary>
    Private SetOrClear, SingleSelectOnly As Boolean
    ''' <summary>
    ''' Relabels the OK button: a search label with no selection, and otherwise an OK or select
    ''' label depending on the mode.
    ''' </summary>
    Private Sub lstFound_ClickX() Handles lstFound.ClickX
        If SetOrClear Then Exit Sub
        If lstFound.SelectedItems.Count > 0 Then
            If SingleSelectOnly Then
                cmdOk.Text = LG(9)
            Else
                cmdOk.Text = LG(584) ' Select
            End If
        Else
            cmdOk.Text = LG(583)
        End If
    End Sub
    Private Sub lstFound_DblClick() Handles lstFound.DblClick
        ' A double-click acts like pressing OK on the current selection.
        cmdOk_Click(cmdOk, New System.EventArgs()) ' DblClick=enter
    End Sub

    ''' <summary>
    ''' Only the first text box is handled. Alt alone moves focus with Tab. Any other key without
    ''' Alt clears the list when the text is empty, or else unselects all rows so that OK searches
    ''' again. InProc blocks re-entry while this runs.
    ''' </summary>
    Private Sub txt1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt1.KeyDown
        Static InProc As Boolean
        Dim Index As Short = txt1.GetIndex(sender)
        If InProc Or Index <> 0 Then Exit Sub
        If e.KeyCode = System.Windows.Forms.Keys.Menu And e.Alt Then
            SendKeys.Send(vbTab)
        ElseIf Not e.Alt Then
            InProc = True
            If txt1.Item(0).Text = "" Then
                ClearFoundList()
            ElseIf lstFound.SelectedItems.Count > 0 Then
                Dim id As Integer
                SetOrClear = True
                For id = 0 To lstFound.ListCount - 1
                    If lstFound.GetSelected(id) Then
                        lstFound.SetSelected(id, False)
                        ' Stops as soon as nothing is selected, which saves going through the rest
                        ' of the list.
                        If lstFound.SelectedItems.Count = 0 Then Exit For
                    End If
                Next
                SetOrClear = False
                lstFound_ClickX()
            End If
            InProc = False
        End If
    End Sub
    Private Sub UnloadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer is disabled before Unload so it fires only once.
        UnloadTimer.Enabled = False : Unload()
    End Sub

    Private Sub Cb1_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb1.SelectedValueChanged
        ' The extension participation search uses the checkbox instead of the text box.
        If cb1.SelectedIndex = 3 Then
            CheckBox1.Visible = True
            _txt1_0.Visible = False
        Else
            CheckBox1.Visible = False
            _txt1_0.Visible = True
        End If
    End Sub
End Class
