' Dialog that lists, for the StammNr and MandantNr set through Set_StammNr_MandantNr, devices of
' type 15 with a nonzero DX_I4, and shows each device's granted control outputs as one grid column
' per bit taken from its sBytes value. The user marks or clears outputs by click, space, + and -.
' The OK button turns each changed row back into a bitmask, writes it with
' Update_Device_Rechte_OEM and commits, rolling back on any failure. Load prepares the empty form,
' Shown builds the grid and copies every output cell into its Tag, and cmdOk_Click compares
' against that copy. CellEnter, two timers and the EnterCellDone and RowColSelDone flags keep the
' cursor inside each row's editable outputs, show the selected output's description and stop one
' click from toggling twice.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class grantsbitsxxxF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Records why the form is closing; it stays ulLoading from Load until the end of Shown, and
	''' FormClosing refuses a close only while it is ulUser and the cursor shows busy.
	''' </summary>
	Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	
	''' <summary>
	''' Backing value of MousePointer; a nonzero code doubles as a busy flag that blocks OK, turns
	''' Cancel into a no-op and refuses user closes.
	''' </summary>
	Dim FormMousePtr As Integer
	
	''' <summary>
	''' Key values given by Set_StammNr_MandantNr; they select the rows read in Shown and are passed
	''' to every update in cmdOk_Click.
	''' </summary>
	Dim StammNr As Integer
	Dim MandantNr As Integer
	
	''' <summary>
	''' Row and column of the last entered editable cell, set in fg1_CellEnter and read later by
	''' Set_OutputDesc when Timer2 fires.
	''' </summary>
	Dim rx As Integer
	Dim cx As Integer
	
	''' <summary>
	''' EnterCellDone is set when entering an editable cell, so fg1ClickX swallows that click
	''' instead of toggling; RowColSelDone is set when a click did toggle, so the double-click
	''' handler does not toggle again.
	''' </summary>
	Dim EnterCellDone As Boolean
	Dim RowColSelDone As Boolean
	
	''' <summary>
	''' Guards Load against running twice and lets Unload act only on a loaded form; cleared again
	''' on Disposed.
	''' </summary>
	Dim FormLoaded As Boolean
	''' <summary>
	''' True while the left button is held over the grid, so Timer1 does not move the current cell
	''' during a drag selection.
	''' </summary>
	Dim fg1MouseDown As Boolean
	
	''' <summary>
	''' Clears the key values and marks the close as ulUnload before closing, so FormClosing does
	''' not treat it as a user close; does nothing if the form was never loaded.
	''' </summary>
	Public Sub Unload()
		If FormLoaded Then
			StammNr = 0
			MandantNr = 0
			UnloadMode = UnloadModeEnum.ulUnload
			Close()
		End If
	End Sub

	''' <summary>
	''' Maps the pointer codes 0, 11 and 13 to cursors and raises error 5 for any other code; the
	''' stored code is what the rest of the form reads as its busy state.
	''' </summary>
	Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
            Select Case FormMousePtr
                Case 0 '  0 - Standard
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 '  11 - Uhr
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 '  13 - AppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5) ' "Ungültiger Prozeduraufruf oder ungültiges Argument
            End Select
        End Set
    End Property
	
	''' <summary>
	''' Must be called before the form is shown, since Shown builds the grid from these values.
	''' </summary>
	Public Sub Set_StammNr_MandantNr(ByVal StammNrX As Integer, ByVal MandantNrX As Integer)
		
		StammNr = StammNrX
		MandantNr = MandantNrX
		
	End Sub
	
    ''' <summary>
    ''' Row-first wrapper over the DataGridView, whose Item takes column then row; errors such as an
    ''' index out of range are swallowed, so a failed read yields an empty string and a failed write
    ''' is dropped.
    ''' </summary>
    Private Property fg1_TextMatrix(ByVal r As Integer, ByVal c As Integer) As String
        Get
            fg1_TextMatrix = ""
            On Error Resume Next
            fg1_TextMatrix = fg1.Item(c, r).Value
            On Error GoTo 0
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            fg1.Item(c, r).Value = Value
            On Error GoTo 0
        End Set
    End Property

    ''' <summary>
    ''' The row Tag holds the index of the last column that may carry a grant for that device, 3
    ''' plus its output count; a failed read, e.g. for a missing row, yields -1.
    ''' </summary>
    Private Property fg1_RowData(ByVal r As Integer) As Integer
        Get
            fg1_RowData = -1
            On Error Resume Next
            fg1_RowData = fg1.Rows(r).Tag
            On Error GoTo 0
        End Get
        Set(ByVal Value As Integer)
            On Error Resume Next
            fg1.Rows(r).Tag = Value
            On Error GoTo 0
        End Set
    End Property
	
	''' <summary>
	''' Builds the grid: reads the matching devices, creates 28 columns (four fixed, 24 output
	''' bits), fills one row per device and then trims the output columns to the highest output
	''' count or set bit found. Returns False when Get_AddModuleCnt reports AktMandant or the read
	''' fails, and Shown then closes the form.
	''' </summary>
	Private Function Get_AddModuleRights_fg(ByVal StammNr As Integer, ByVal MandantNr As Integer) As Boolean
		
		'  Variablendeklaration
		
        Dim xcnt As Integer
        Dim i As Integer
        Dim Id As Integer
        Dim k As Integer
        Dim c As Integer

        ' Lese-Array
        Dim xRd(,) As String

        Dim RowCnt As Integer
        Dim ColCnt As Integer

        Dim CtrlCnt As Integer
        Dim ZMOutputCnt As Integer
        Dim MaxCtrlCnt As Integer

        Dim EOFX As Boolean

        Dim Tab, Felder, Where, Sort As String
        Dim AktMandant As Boolean

        fg1.Columns.Clear()

        Tab = "quadalin.VDevice_Rechte"
        Felder = "Device_Beschreibung,DeviceNr,LeserNr,ZeitzonenNr,DX_I4,sBytes"
        Where = " where StammNr=" & StammNr & " and DeviceTyp in ('15') and not (DX_I4 = 0)"
        Sort = "order by Device_Beschreibung,LeserNr,DeviceNr"

        xcnt = Get_AddModuleCnt(MandantNr, AktMandant)
        If AktMandant Then Exit Function

        ' A zero count still sizes the read array for one row.
        If xcnt = 0 Then xcnt = 1

        ColCnt = 6

        ReDim xRd(xcnt, ColCnt)

        MandantSelectX1(MandantNr, Tab, Where)

        If Not ReadXRowsXFields(Tab, Felder, Where, Sort, ColCnt, xcnt, xRd, 100, RowCnt, EOFX, 0, 0) Then
            Erase xRd
            Exit Function
        End If

        For i = 1 To 28
            fg1.Columns.Add("", "")
        Next i

        ' At least one row is added, so an empty result still leaves a cell for the cursor and for
        ' the Tag copy in Shown.
        fg1.Rows.Add(0 + MaxI(1, RowCnt))

        fg1.SelectionMode = DataGridViewSelectionMode.CellSelect

        fg1.AllowUserToAddRows = False
        fg1.AllowUserToDeleteRows = False
        fg1.AllowUserToOrderColumns = False
        fg1.AllowUserToResizeRows = False
        fg1.AutoSize = False
        fg1.EditMode = DataGridViewEditMode.EditProgrammatically
        fg1.MultiSelect = True
        fg1.RowHeadersVisible = False
        fg1.ShowCellErrors = False
        fg1.ShowRowErrors = False
        fg1.StandardTab = False

        fg1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        fg1.Columns(0).DefaultCellStyle.BackColor = Color.Linen
        fg1.Columns(0).Width = 120
        fg1.Columns(0).HeaderText = LG(255) '"Bezeichnung"
        fg1.Columns(0).ReadOnly = True

        fg1.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        fg1.Columns(1).DefaultCellStyle.BackColor = Color.Linen
        fg1.Columns(1).Width = 52
        fg1.Columns(1).HeaderText = LG(169) '"Nummer"
        fg1.Columns(1).ReadOnly = True

        fg1.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        fg1.Columns(2).DefaultCellStyle.BackColor = Color.Linen
        fg1.Columns(2).Width = 54
        fg1.Columns(2).HeaderText = leser
        fg1.Columns(2).ReadOnly = True

        fg1.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        fg1.Columns(3).DefaultCellStyle.BackColor = Color.Linen
        fg1.Columns(3).Width = 47
        fg1.Columns(3).HeaderText = LG(539) '"Zeitzone"
        fg1.Columns(3).ReadOnly = True

        ' Output columns are headed 1 to 24 and default to the QBColor 4 background; the cells a
        ' device actually has are recolored per row below.
        For i = 4 To fg1.Columns.Count - 1

            fg1.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            fg1.Columns(i).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromOle(QBColor(4))
            fg1.Columns(i).Width = 26
            fg1.Columns(i).HeaderText = CStr(i - 3)
            fg1.Columns(i).ReadOnly = False
        Next i

        ' With no devices only the first two output columns are kept and the row's last editable
        ' column is set to 0, which leaves OK disabled in Shown.
        If RowCnt = 0 Then

            For i = 27 To 6 Step -1

                fg1.Columns.RemoveAt(i)

            Next i

            fg1_RowData(0) = 0

            fg1.CurrentCell = fg1.Item(4, 0)

            Erase xRd
            Get_AddModuleRights_fg = True
            Exit Function

        End If

        ' Grid rows are 0-based while the read array is 1-based, so Id runs one behind i.
        Id = -1

        For i = 1 To RowCnt

            Id = Id + 1

            ' Fixwerte
            fg1_TextMatrix(Id, 0) = xRd(i, 1) ' Bezeichner
            fg1_TextMatrix(Id, 1) = xRd(i, 2) ' Nr
            fg1_TextMatrix(Id, 2) = xRd(i, 3) ' Leserzuord.
            fg1_TextMatrix(Id, 3) = xRd(i, 4) ' ZeitzonenNr

            ' Steuerbyte-Muster
            ZMOutputCnt = ZMConfOutputCnt(xRd(i, 5))
            ' MaxCtrlCnt collects the widest device so the final trim keeps every column any row
            ' uses.
            MaxCtrlCnt = MaxI(MaxCtrlCnt, ZMOutputCnt)

            ' vorhandene Ausgänge voreinstellen
            For c = 1 To ZMOutputCnt
                ' Cells up to the device's output count get the OLE system color &H80000005; later
                ' cells keep the column default.
                fg1.Item(3 + c, Id).Style.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Next c

            ' Rechte
            CtrlCnt = 0

            k = valHexStrI(xRd(i, 6)) ' eigentliche Gruppe

            ' Walks the bits from lowest up: bit n, counting from 1, belongs to column 3 + n.
            ' Example: a value of 5 with an output count of 2 marks column 4 with <+> and column 6
            ' with [+], since output 3 lies beyond what the device has; bits past column 27 are
            ' ignored.
            Do While k > 0
                CtrlCnt = CtrlCnt + 1 ' Bitnr. als Ctrlnummer ( +1 da bei 0 beginnend...)
                If (k And 1) = 1 Then
                    c = 3 + CtrlCnt ' Spaltennr. der Ctrlnr. entsprechend + 3 offsetten
                    If c < fg1.Columns.Count Then
                        If CtrlCnt > ZMOutputCnt Then
                            fg1_TextMatrix(Id, c) = "[+]"
                        Else
                            fg1_TextMatrix(Id, c) = "<+>"
                        End If
                        MaxCtrlCnt = MaxI(MaxCtrlCnt, CtrlCnt)
                    End If
                End If
                k = k \ 2
            Loop

            ' Lets clicks, keys and CellEnter know the last editable column of this row; with 2
            ' outputs it is 5.
            fg1_RowData(Id) = 3 + ZMOutputCnt ' Linksaussen für 1. Steuerung

        Next i

        ' Removes surplus output columns from the right; e.g. MaxCtrlCnt 3 removes columns 27 down
        ' to 7, leaving outputs 1 to 3 in columns 4 to 6.
        For i = 27 To 4 + MaxCtrlCnt Step -1
            fg1.Columns.RemoveAt(i)
        Next i

        Erase xRd
        Get_AddModuleRights_fg = True
		
	End Function
	
	''' <summary>
	''' Shows the stored description of the output under rx and cx next to the device description.
	''' Feld turns the column back into the output number, e.g. column 6 gives output 3; a device
	''' number of 0 shows the placeholder instead. Errors are reported with row and column as info
	''' text and the method ends.
	''' </summary>
	Private Sub Set_OutputDesc()
		
        Dim Bezeichner As String
		Dim i As Integer
		Dim Feld As Integer
		Dim Where As String
        Dim Platzhalter As Boolean
        On Error GoTo ErrorHandler
        Feld = cx - 3
        i = valI(fg1_TextMatrix(rx, 1), False) ' DeviceNr
        If i = 0 Then
            lblZMInfo(2).Text = ".........."
            Exit Sub
        End If
        Bezeichner = "Beschreibung"
        Where = "where DeviceNr=" & CStr(i) & " and Ausgang=" & CStr(Feld)
        ' Where is reused to hold the looked-up description.
        Where = Get_Field("quadalin.IO_Device_OutputDesc", Bezeichner, Where, Platzhalter, False)
        lblZMInfo(2).Text = Format2(fg1_TextMatrix(rx, 0), Where)
Continue2:
        Exit Sub
ErrorHandler:
        '        Error-Parameter = Fehlernummer, Quell-Form/Art, Quell-Prozedur, Info-Text, bUserErr
        Where = CStr(rx) & "," & CStr(Feld)
        Display_ErrMsg(Err, Me.Name, "Set_OutputDesc", Where, False)
        Resume Continue2
		
	End Sub
	
	''' <summary>
	''' Applies a mark or a clear to every selected cell; marking skips cells past the row's last
	''' editable column, while clearing has no column limit and also empties [+] cells.
	''' </summary>
	Private Sub Set_RowColSel(ByVal DoSet As Boolean)
		
		Dim r, c, i As Integer
		
		With fg1
            For i = 0 To .SelectedCells.Count - 1
                r = .SelectedCells(i).RowIndex
                c = .SelectedCells(i).ColumnIndex
                If DoSet Then
                    If c <= fg1_RowData(r) Then fg1_TextMatrix(r, c) = "<+>"
                Else
                    fg1_TextMatrix(r, c) = ""
                End If
            Next i
        End With
		
	End Sub
	
	''' <summary>
	''' Toggles the current selection from a clicked cell: if that cell shows &lt;+&gt; all selected
	''' cells are cleared, otherwise they are marked when the cell lies within the row's range.
	''' Header clicks and fixed columns are ignored, and a click that just entered a cell only
	''' resets both flags, so moving into a cell does not change it.
	''' </summary>
	Private Sub fg1ClickX(ByVal r As Integer, ByVal c As Integer)
		
        If r < 0 Or c < 4 Then Exit Sub

        If EnterCellDone Then

            RowColSelDone = False
            EnterCellDone = False

            Exit Sub

        End If

        RowColSelDone = True
		
        If CStr(fg1.Item(c, r).Value) = "<+>" Then
            Set_RowColSel(False)
        Else
            If c <= fg1_RowData(r) Then
                Set_RowColSel(True)
            End If
        End If
		
	End Sub
	
    Private Sub fg1_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles fg1.CellMouseClick
        ' den rest bearbeitet cellMouseDoubleClick
        Dim r As Integer = e.RowIndex
        Dim c As Integer = e.ColumnIndex

        fg1ClickX(r, c)

    End Sub

    Private Sub fg1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles fg1.CellMouseDoubleClick
        ' erfordert Steuerung durch CellEnter

        If RowColSelDone Then
            ' else da sonst 2x als Doppelklick behandelt wenn letzter doppelklick vom Properties-Dialog
            ' als close mit enter geendet hat...

            ' nicht bearbeiten
            Exit Sub
        End If

        ' Reached only when the preceding click did not toggle, typically because it was swallowed
        ' as a cell enter, so the double click toggles exactly once.
        Dim r As Integer = e.RowIndex
        Dim c As Integer = e.ColumnIndex

        fg1ClickX(r, c)

    End Sub

    ''' <summary>
    ''' Keeps the cursor in editable cells: entering a fixed column arms Timer1 with interval 10,
    ''' entering a column past the row's range arms it with interval 20, and Timer1_Tick reads the
    ''' interval back to pick the target. An editable cell, when the form is idle and the grid
    ''' visible, has its position stored and Timer2 armed to show its description.
    ''' </summary>
    Private Sub fg1_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles fg1.CellEnter

        If e.ColumnIndex < 4 Then
            xTimer1(200, 1)
            Timer1.Interval = 10
            Timer1.Enabled = True
            Exit Sub
        End If

        If e.ColumnIndex > fg1_RowData(e.RowIndex) Then
            xTimer1(200, 1)
            Timer1.Interval = 20
            Timer1.Enabled = True
            Exit Sub
        End If

        ' wirkt auch für späten Aufruf!
        If MousePointer = 0 AndAlso fg1.Visible Then
            rx = fg1.CurrentCell.RowIndex
            cx = fg1.CurrentCell.ColumnIndex

            xTimer2(200, 1)

            Timer2.Interval = 10
            Timer2.Enabled = True

            EnterCellDone = True

        End If

    End Sub

    ''' <summary>
    ''' These three handlers keep fg1MouseDown in step with the left button for Timer1_Tick.
    ''' </summary>
    Private Sub fg1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseDown
        fg1MouseDown = True

    End Sub

    Private Sub fg1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseMove

        fg1MouseDown = e.Button = System.Windows.Forms.MouseButtons.Left

    End Sub

    Private Sub fg1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseUp

        fg1MouseDown = False

    End Sub

    ''' <summary>
    ''' Space toggles like a click, + marks and - clears the selection; each is marked handled so
    ''' the grid does not process the key further.
    ''' </summary>
    Private Sub fg1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles fg1.KeyPress

        Dim KeyAscii As Integer = Asc(e.KeyChar)

        Dim r As Integer = fg1.CurrentCell.RowIndex
        Dim c As Integer = fg1.CurrentCell.ColumnIndex

        Select Case KeyAscii

            Case Asc(" ") '32
                ' toggeln                        
                EnterCellDone = False 'sonst Toggel so toggeln, daß nichts passiert, bzw nur auf Cellenter reagiert...?!
                fg1ClickX(r, c)
                e.Handled = True

            Case Asc("+") '43
                Set_RowColSel(True)
                e.Handled = True

            Case Asc("-") '45
                Set_RowColSel(False)
                e.Handled = True

        End Select

    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' Escape soll generell abbrechen, auch beim Griff in einen laufenden Prozess...
        ' Esc selbst kann ja keine Daten zurückliefern.....

        If MousePointer <> 0 Then

            ' kann ja nur passieren, wenn der Dialog auf nicht Modaler Basis läuft...
            ' also: jetzt muss trotzdem hier das DialogResult = None gesetzt werden, da es derzeit bei MousePointer <> egal eben so aufgerufen wird....
            ' Lösung für Nonmodal wäre wahrscheinlich zu sperren, oder, erst wenn fertig wäre REAL das DialogResult zu setzen, vorher < NONE

            ' sonst raus hier...
            Me.DialogResult = DialogResult.None

            Exit Sub

        End If

        ' Marked as ulCancel before setting the result so FormClosing does not treat the close as
        ' a user close.
        UnloadMode = UnloadModeEnum.ulCancel

        Me.DialogResult = DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' Writes back every row whose marks differ from the copy in the cell Tags as one transaction:
    ''' the updates are committed only if at least one row was written, and any failure rolls back
    ''' and leaves the form open with the cursor reset.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        '  Ausgeben der Werte und Schließen der Form

        ' Anzahl geänderter Zeilen
        Dim i As Integer

        Dim r As Integer
        Dim c As Integer

        Dim DeviceNr As Integer

        Dim x As Boolean
        Dim fl_done As Boolean

        ' Rechte Bit-Array
        Dim w As Integer

        ' Ignored while busy; the wait cursor set next also blocks user closes until the writes
        ' end.
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11

        With fg1

            ' für alle Configs
            For r = 0 To .Rows.Count - 1

                For c = 4 To .Columns.Count - 1

                    ' A cell counts as changed when its Tag was non-empty and it no longer shows
                    ' <+>, or when the Tag was empty and it now shows <+>; the first changed cell
                    ' decides the row.
                    If CStr(fg1.Item(c, r).Tag) <> "" Then
                        x = CStr(fg1.Item(c, r).Value) <> "<+>"
                    Else
                        x = CStr(fg1.Item(c, r).Value) = "<+>"
                    End If

                    If x Then Exit For

                Next c

                If x Then

                    ' berechnen
                    Dim w1 As Integer = 1
                    ' Rebuilds the bitmask from the row's output columns, column 4 as bit value 1
                    ' and each next column doubling; only <+> sets a bit. Example: <+> in columns
                    ' 4 and 6 gives 1 Or 4 = 5.
                    w = 0

                    For c = 4 To .Columns.Count - 1

                        If CStr(.Item(c, r).Value) = "<+>" Then w = w Or w1

                        w1 = w1 * 2

                    Next c


                    ' ausgeben

                    ' DvNr aus dieser Zeile
                    DeviceNr = valI(CStr(.Item(1, r).Value), False)

                    ' device in einem aktuellen Mandanten?
                    Dim Mand As Integer
                    ' A true fl_done from Get_Device_Mandant is treated as failure and rolls back.
                    Mand = Get_Device_Mandant(DeviceNr, fl_done)
                    If fl_done Then GoTo ErrorHandler

                    ' Aktion und RootChk, immer, also eigentlich gar nicht....

                    ' StammNr, DeviceNr, DX_I4 = w, Mandant und alles andere 0
                    If Not Update_Device_Rechte_OEM(StammNr, DeviceNr, 0,
                            0, 0, 0, 0,
                            0, 0, w, 0,
                            bediener, Mand,
                            False, True, False) Then GoTo ErrorHandler

                    i = i + 1

                End If

            Next r

        End With

        ' Commit runs only when something was written; with no changes the dialog still closes
        ' with OK.
        If i > 0 Then

            If Not Commit() Then GoTo ErrorHandler

        End If

        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = DialogResult.OK
        Exit Sub

ErrorHandler:
        Rollback()
        MousePointer = 0
        Exit Sub

    End Sub

    ''' <summary>
    ''' F1 without Shift, Ctrl or Alt opens help context 0.
    ''' </summary>
    Private Sub grantsbitsxxxF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(0)

        End Select

    End Sub

    ''' <summary>
    ''' Builds and shows the grid once the form is visible, under a wait cursor, and closes the form
    ''' if loading fails. These loop variables are local, so the form-level rx and cx are untouched
    ''' here.
    ''' </summary>
    Private Sub grantsbitsxxxF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim cx As Integer
        Dim rx As Integer

        MousePointer = 11
        Me.Refresh()

        If Not Get_AddModuleRights_fg(StammNr, MandantNr) Then
            Close()
            Exit Sub
        End If

        frm1.Text = Me.Tag
        lblZMInfo(0).Text = xDeviceTypen(21)
        lblZMInfo(1).Text = Format2(LG(1172), LG(1276)) ' "Gruppe"/"Berechtigungen"

        ' Text ins fg1, damit Enter-Save geht, also Text = Text
        For rx = 0 To MaxI(0, fg1.Rows.Count - 1)
            For cx = 4 To MaxI(4, fg1.Columns.Count - 1)
                ' Each output cell's text is copied into its Tag as the reference cmdOk_Click
                ' compares against.
                fg1.Item(cx, rx).Tag = fg1_TextMatrix(rx, cx)
            Next cx
        Next rx

        ' The integer converts to Boolean: OK is enabled only when the first row has a nonzero
        ' last editable column, which an empty result does not.
        cmdOk.Enabled = fg1_RowData(0)
        cmdEsc.Enabled = True

        MousePointer = 0

        fg1.Visible = True

        xSetFocus(Me.fg1, False)

        ' um die Status richtig zu bekommen
        fg1_CellEnter(fg1, New System.Windows.Forms.DataGridViewCellEventArgs(4, 0))

        ' erst danach ist  unloadMOde <> 5 und so das Cancel - Clean I/O fallen kann (Unload-D_Tritt ein)
        ' aber vor TimerStart-Operationen
        UnloadMode = UnloadModeEnum.ulUser

    End Sub

    ''' <summary>
    ''' Runs once per form instance: sets ulLoading so FormClosing will not block closes, hides the
    ''' grid until Shown fills it, and disables both buttons until then.
    ''' </summary>
    Private Sub grantsbitsxxxF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If FormLoaded Then Exit Sub

        FormLoaded = True

        UnloadMode = UnloadModeEnum.ulLoading

        CenterToParent()

        fg1.Visible = False

        Dim bmp As Bitmap = CType(els5F.imgSmallIcons.Images(ICON_STG_OEM), Bitmap)
        Icon = System.Drawing.Icon.FromHandle(bmp.GetHicon())

        Text = Format2(LG(380), LG(1172) & " - " & LG(1276)) ' "Modul Gruppenberechtigung"

        frm1.Text = ""

        lblZMInfo(0).Text = ".........."
        lblZMInfo(1).Text = ".........."
        lblZMInfo(2).Text = ".........."
        cmdOk.Text = LG(97) ' "Ok"
        cmdEsc.Text = LG(10) ' "&Cancel"

        cmdOk.Enabled = False
        cmdEsc.Enabled = False


    End Sub

    ''' <summary>
    ''' A close is refused with a beep only when UnloadMode is still ulUser and the cursor shows
    ''' busy; Unload, OK and Cancel set another mode first.
    ''' </summary>
    Private Sub grantsbitsxxxF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' während noch wichtige MousePointer-Ops laufen, genau auch nicht die Form zumachen....

        ' Set By: Close by XCLOSE Button oder Menü Item, Calls Check and RC0 = Cancel UnLoad...
        '       : Form unload by whatever - after UnloadModeEnum Set       ...

        If UnloadMode = UnloadModeEnum.ulUser AndAlso MousePointer <> 0 Then
            BeepZ()
            e.Cancel = True
        End If

    End Sub

    Private Sub grantsbitsxxxF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        FormLoaded = False

    End Sub

#Region "Timers"

    Private WithEvents Timer1 As New System.Windows.Forms.Timer
	
	
    ''' <summary>
    ''' Moves the current cell back into the editable range after CellEnter asked for it: interval
    ''' 20 means past the range, so the row's last editable column (at least 4) is used; any other
    ''' interval means column 4. Waits while the left button is held or xTimer1(0, 2) returns False;
    ''' setting the cell raises CellEnter again.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

        Dim cx As Integer

        If fg1MouseDown Then Exit Sub

        ' Sicherheits-Auslösung

        If Not xTimer1(0, 2) Then Exit Sub

        Timer1.Enabled = False

        If Timer1.Interval = 20 Then
            cx = fg1_RowData(fg1.CurrentCell.RowIndex)
            If cx < 4 Then cx = 4
        Else
            cx = 4
        End If

        On Error Resume Next
        fg1.CurrentCell = fg1.Item(cx, fg1.CurrentCell.RowIndex)
        On Error GoTo 0

    End Sub

    Private WithEvents Timer2 As New System.Windows.Forms.Timer
	
    ''' <summary>
    ''' Shows the output description for the cell stored by CellEnter once xTimer2(0, 2) allows it,
    ''' and disables itself so each arming fires once.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
        ' Ausgang desc

        If Not xTimer2(0, 2) Then Exit Sub

        ' B/S nur ungenau Slave steuerbar (schnelles Ein-Ausschalten....)
        Timer2.Enabled = False

        Set_OutputDesc()

    End Sub
#End Region

End Class
