' Lists master-card records from quadalin.Stamms in a dialog that runs in one of two modes, chosen
' by ShowEditMasterCards before the form loads. In pick mode, inactive cards (ST_S5=1) are left
' out and OK needs exactly one selected row, which the calling form reads from the list. In edit
' mode every matching card is shown with a status column, and the context menu, a double-click or
' Enter either opens a card's properties or marks it for activation or inactivation. A marked row
' gets the sub-item Tag "update", and that change is written to ST_S5 only when OK is pressed. The
' form's Tag carries a card number to center when the form is shown, and carries "ok" or "cancel"
' back to the caller.
Option Strict Off
Option Explicit On 

Friend Class mastercardF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Search window used by Find_lv; it is released in Unload through UnloadNewFindLvF.
    ''' </summary>
    Private f As findlvF
    ''' <summary>
    ''' Backing value of MousePointer; FormClosing refuses to close while it is not 0, which is the
    ''' case during the load in Shown.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set on the first Load and cleared in Disposed, so Load builds the columns only once and
    ''' Unload does nothing after disposal.
    ''' </summary>
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Set by Update_ST_S5 when a database update fails; cmdOk_Click resets it before its loop and
    ''' checks it afterwards.
    ''' </summary>
    Private UpdateFailed As Boolean


    ''' <summary>
    ''' Does nothing unless the form has been loaded; otherwise it releases the search window first
    ''' and then closes the form.
    ''' </summary>
    Sub Unload()

        'dieses Sub muss vor einem RaiseEvent stehen, sonst bleibt die Form auch
        'noch nach Close En-Abled. Dadurch dass Close Terminate aufruft, wird
        'dann auch "Find_Form_Unload" ausgeführt, wodurch die Form wieder
        'Dis-Abled wird OBWOHL die Close-Methode schon aufgerufen wurde.

        If FormLoaded Then

            Call UnloadNewFindLvF(f)

            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Maps the numeric pointer codes to cursors: 0 gives the default arrow, 11 the wait cursor and
    ''' 13 the AppStarting cursor.
    ''' </summary>
    Private Property MousePointer() As Integer

        Get

            MousePointer = FormMousePtr

        End Get
        Set(ByVal MP As Integer)

            FormMousePtr = MP

            Select Case FormMousePtr

                Case 0 ' vbArrow
                    Me.Cursor = Cursors.Default

                Case 11 'A wait pointer.

                    Me.Cursor = Cursors.WaitCursor
                Case 13

                    Me.Cursor = Cursors.AppStarting

                ' Any other code raises run-time error 5, so callers may pass only 0, 11 or 13.
                Case Else

                    Err.Raise(5)

            End Select


        End Set

    End Property


    ''' <summary>
    ''' Despite its name, this is the backing field of ShowEditMasterCards, which switches the whole
    ''' form between pick mode and edit mode.
    ''' </summary>
    Private _OnlyShowMasterCards As Boolean
    Public Property ShowEditMasterCards() As Boolean

        Get
            ShowEditMasterCards = _OnlyShowMasterCards
        End Get
        Set(ByVal Value As Boolean)
            _OnlyShowMasterCards = Value
        End Set
    End Property

    ''' <summary>
    ''' Only read in the dealer version: when True, the list is limited to the current MandantNr
    ''' instead of the selected or device mandant.
    ''' </summary>
    Private _ShowAllMasterCards As Boolean
    Public Property ShowAllMasterCards() As Boolean

        Get
            ShowAllMasterCards = _ShowAllMasterCards
        End Get
        Set(ByVal Value As Boolean)
            _ShowAllMasterCards = Value
        End Set
    End Property

    ''' <summary>
    ''' StammNr is an output. It is parsed from the first part of the item Tag
    ''' ("StammNr&lt;Tab&gt;KartenNr") and then passed to STAMM1.Edit_Stamm with type "F2".
    ''' </summary>
    Private Sub Edit_Stamm(ByVal xTag As String, ByRef StammNr As Integer)

        'zuerst den Datensatz aus der DB lesen
        'und dann die Dialog-Überschrift setzen

        Dim s() As String = Split(xTag, vbTab)
        Dim xst As String

        ' A Tag that does not split into exactly two parts (for example, a card number containing
        ' a tab) skips the edit and leaves StammNr as the caller passed it.
        If s.Length = 2 Then

            xst = s(0)

            StammNr = ELS5_FCT.valI(xst)

            ' --------------------------------------------------------
            ' Überschrift und Eigenschaften
            ' --------------------------------------------------------
            Call STAMM1.Edit_Stamm(StammNr, "F2")

        End If

    End Sub

    ''' <summary>
    ''' Re-reads card number, name and last-change date and user for one record after it has been
    ''' edited, and writes them back into the list row.
    ''' </summary>
    Private Sub Refresh_Stamm(ByVal StammNr As Integer, _
                              ByVal itmX As System.Windows.Forms.ListViewItem)

        Dim dmyV(,) As String
        Dim SQLtext As String = "KartenNr,Name,LetzteAenderung_am,LetzteAenderung_von"
        Dim SQLstatement As String = "where StammNr=" & StammNr
        Dim sort As String = ""
        Dim Err As Boolean
        Dim ZR As Integer
        Dim Rows As Integer = 1
        Dim Cols As Integer = 4
        ' The read routine fills the array 1-based, so row 1 and columns 1 to 4 hold the single
        ' expected record.
        ReDim dmyV(Rows, Cols)

        If ELS_5.ReadXRowsXFields("quadalin.Stamms", _
                          SQLtext, SQLstatement, sort, _
                          Cols, Rows, dmyV, 0, ZR, Err, 0, 0) Then
            ' The row is changed only when exactly one record comes back; with no match or a read
            ' error it keeps its old texts.
            If ZR = 1 Then


                'für Mastercards: 
                Dim aXA As String
                Dim aXN As String
                Dim aXLG_am As String
                Dim aXLG_von As String

                aXA = dmyV(1, 1)
                aXN = dmyV(1, 2)
                aXLG_am = dmyV(1, 3)
                aXLG_von = dmyV(1, 4)

                itmX.SubItems.Item(0).Text = aXA 'Karten-Nr.
                itmX.SubItems.Item(1).Text = aXN 'Name
                ' Indices 5 and 6 are the change columns only in edit mode, where status sits at
                ' 4. This routine is only reached from tsmiProperties_Click, which is edit-mode
                ' only.
                itmX.SubItems.Item(5).Text = DateTimeDbToSort(aXLG_am) 'LG-am
                itmX.SubItems.Item(6).Text = aXLG_von 'LG-von

            End If
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Writes the pending active or inactive state of one card to ST_S5 (1 = inactive, 0 = active),
    ''' but only if it differs from the stored value.
    ''' </summary>
    Private Sub Update_ST_S5(ByVal xTag As String, _
                             ByVal Inactivate As Boolean)

        Dim s() As String = Split(xTag, vbTab)
        Dim xSN As String
        Dim xKN As String
        Dim xST_S5 As String
        Dim Err As Boolean
        Dim ErrUpd As Boolean

        If s.Length = 2 Then

            xSN = s(0)
            xKN = s(1)

            'neu ins ST_S5-Feld schreiben 

            If Inactivate Then
                xST_S5 = "1"
            Else
                xST_S5 = "0"
            End If

            Dim dmy As String
            Dim caption As String
            Dim SQLstatement As String

            ' An empty or NULL ST_S5 is treated as "0" (active). Example: a stored NULL with
            ' Inactivate=False gives "0" = "0", so no update is sent.
            dmy = ELS_5.Get_Field("quadalin.Stamms", "ST_S5", "where StammNr=" & xSN, Err, False)

            If dmy = "" Then dmy = "0"

            If dmy <> xST_S5 Then
                'MasterCard aktivieren / inaktivieren
                '---------------------------
                SQLstatement = "update quadalin.Stamms" & _
                               " set ST_S5=" & xST_S5 & _
                               " where StammNr=" & xSN


                ' Caption reads like "<MASTER_CARD>: <card number> -> <activate/inactivate text>"
                ' and is passed with the update together with the operator and mandant.
                caption = MASTER_CARD & ": " & xKN & " -> "

                If Inactivate Then
                    xST_S5 = LG(248) 'inactivate
                Else
                    xST_S5 = LG(249) 'activate
                End If

                caption = caption & xST_S5

                ' A failed update only sets UpdateFailed, so the loop in cmdOk_Click carries on
                ' with the remaining cards.
                If Not SQL_ExecUpdateStatement("quadalin.Stamms", "", caption, SQLstatement, 0, ErrUpd, ELS_5.bediener, ELS_5.mandant.MandantNr) Then UpdateFailed = True


            End If

        End If

        Exit Sub

    End Sub


    ''' <summary>
    ''' Cancel sets both the Tag flag read by the caller and DialogResult, which closes the modal
    ''' dialog.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click

        'Das Cancel-Flag setzen
        'wird im Aufruf-Programm verarbeitet

        Tag = "cancel"
        DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' In edit mode OK saves the marked status changes; in pick mode it only confirms that a card
    ''' is selected.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        Dim i As Integer


        'markierte Mastercard zurückgeben

        If ShowEditMasterCards Then

            UpdateFailed = False

            ' Only rows whose status sub-item carries Tag "update" are written. The text decides
            ' the direction, so a row inactivated and then reactivated sends 0, which Update_ST_S5
            ' skips if the database already holds 0.
            For i = 0 To lvMasterCards.Count - 1 'nur die Mastercard-Liste

                If Not lvMasterCards.Items.Item(i).SubItems.Item(4).Tag Is Nothing AndAlso _
                            CStr(lvMasterCards.Items.Item(i).SubItems.Item(4).Tag) = "update" Then


                    ' "Update":
                    '-----------
                    ' "inactivate" (Inactive=1)
                    ' "activate" (Inactive=0)

                    If lvMasterCards.Items.Item(i).SubItems.Item(4).Text = LG(1420) Then
                        'Text: "inactive"

                        'Feld ST_S5 in Stamms auf 1 setzen
                        Update_ST_S5(lvMasterCards.Items.Item(i).Tag, True)

                    Else

                        'Feld ST_S5 in Stamms auf 0 setzen
                        Update_ST_S5(lvMasterCards.Items.Item(i).Tag, False)

                    End If

                End If

            Next i

            ' The dialog stays open when a status change could not be saved.
            If UpdateFailed Then Return

        Else

            ' In pick mode, OK with no selection acts like Cancel rather than returning "ok"
            ' without a card.
            If lvMasterCards.SelectedItems.Count = 0 Then
                'Mastercard fehlt --> Abbruch
                '====================================

                Tag = "cancel"
                DialogResult = System.Windows.Forms.DialogResult.Cancel

                Return
            End If

        End If

        'die markierte Mastercard wird in Calling-Forms festgestellt

        Tag = "ok"
        DialogResult = System.Windows.Forms.DialogResult.OK

        Exit Sub

    End Sub

    ''' <summary>
    ''' Loads the list after the form is visible; both buttons stay disabled and closing is blocked
    ''' until the load ends at HoMa.
    ''' </summary>
    Private Sub mastercardF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        MousePointer = 11 'vbHourglass

        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        ' The incoming Tag is the card number to center; it must be read here, before Tag is
        ' overwritten with "ok" or "cancel".
        Dim key As String = CType(Tag, String)

        'alle Mastercards aus der Tabelle Stamms lesen,
        'aufsteigend nach StammNr sortiert

        Dim Big_Fields As String

        Dim xArr(,) As String

        Dim Err As Boolean
        Dim ReadErr As Boolean
        Dim itmX As System.Windows.Forms.ListViewItem
        Dim StammNr As Integer

        Dim SNR As String
        Dim KNR As String
        Dim KNM As String
        Dim LGA As String
        Dim LGN As String
        Dim MNR As String

        Dim zz As Integer 'gefundene Einträge (von Lese-Routine)
        Dim iC As Integer 'Row-Counter (laufende Nummer für Tabelle)

        Dim pos_key As Integer = -1

        Dim rFound As Integer

        Dim SQLstatement As String = using1S("where (TransponderTyp='#')", "F2")
        ' Pick mode hides inactive cards; edit mode lists them so that they can be reactivated.
        If Not ShowEditMasterCards Then
            SQLstatement = SQLstatement & " and ((ST_S5 is null) or (ST_S5=0))"
        End If
        Dim SQLsortage As String = "order by StammNr"


        If ELS_5.HAENDLER_VERSION Then

            If Me.ShowAllMasterCards Then
                ' MandantNr is used as a condition, so a MandantNr of 0 adds no mandant filter.
                If ELS_5.mandant.MandantNr Then
                    SQLstatement = SQLstatement & " and " & using1I("(MandantNr=#)", ELS_5.mandant.MandantNr)
                End If
            Else
                If ELS_5.mandant.MandantSelected Then
                    SQLstatement = SQLstatement & " and " & ELS_5.mandant.MandantSelect2
                Else
                    Dim xc As Integer = ELS_5.device.DeviceMndt
                    SQLstatement = SQLstatement & " and " & using1I("(MandantNr=#)", xc)

                End If
            End If

        End If


        ' The count is taken first so that the array and the item array can be sized; with 0 found
        ' or a count error the list stays empty.
        rFound = Get_Count("quadalin.Stamms", SQLstatement, 0, Err)

        If Not Err Then

            If rFound Then

                frmFound.Text = Format2(LG(586) & " ", rFound)

                Big_Fields = "StammNr,TransponderSNr,KartenNr,Name,LetzteAenderung_am,LetzteAenderung_von,MandantNr,ST_S5"

                Dim f As Integer = 8
                ' Rows are 1-based up to rFound and columns 1 to 8 follow the order of Big_Fields;
                ' ST_S5 is column 8.
                ReDim xArr(rFound, f)

                Dim retArr(rFound - 1) As ListViewItem
                Dim rCont() As String
                ' One text per list column; the same array is reused for every row, as the
                ' ListViewItem is built from its values.
                ReDim rCont(lvMasterCards.Columns.Count - 1)

                If ReadXRowsXFields("quadalin.Stamms", _
                                    Big_Fields, SQLstatement, SQLsortage, _
                                    f, rFound, xArr, 100, zz, ReadErr, 0, 0) Then

                    For iC = 1 To zz

                        'StammNr,TransponderSNr,KartenNr,Name,LetzteAenderung_am,LetzteAenderung_von,MandantNr

                        StammNr = valI(xArr(iC, 1))
                        SNR = xArr(iC, 2)
                        KNR = xArr(iC, 3)
                        KNM = xArr(iC, 4) 'Name
                        LGA = xArr(iC, 5)
                        LGA = DateTimeDbToSort(LGA)
                        LGN = xArr(iC, 6)
                        MNR = xArr(iC, 7)

                        rCont(0) = KNR
                        rCont(1) = KNM
                        rCont(2) = SNR

                        'die Anzahl der Geräte, auf die diese MasterCard programmiert ist

                        Dim anz_devices As Integer

                        anz_devices = Get_MasterCard_DeviceCount(StammNr, KNR, Err)

                        ' An error here jumps past AddRange, so none of the rows read so far are
                        ' shown, but the buttons are still enabled at HoMa.
                        If Err Then GoTo HoMa

                        rCont(3) = strSpace(anz_devices, 4)

                        ' Columns after the device count shift by one in edit mode, where the
                        ' status column sits at index 4. Example: LGA goes to index 5 in edit mode
                        ' and to index 4 in pick mode.
                        Dim pos_x As Integer = 4
                        Dim XImageKey As Integer

                        If ShowEditMasterCards Then
                            ' ST_S5 "1" shows as inactive with image 1; anything else, including
                            ' NULL, shows as active with image 0.
                            If xArr(iC, 8) = "1" Then
                                rCont(pos_x) = LG(1420) 'inactive
                                XImageKey = 1
                            Else
                                rCont(pos_x) = LG(70) 'active
                                XImageKey = 0
                            End If
                            pos_x = pos_x + 1
                        Else

                            XImageKey = 0

                        End If

                        rCont(pos_x) = LGA
                        pos_x = pos_x + 1
                        rCont(pos_x) = LGN
                        pos_x = pos_x + 1
                        If ShowMandant Then
                            rCont(pos_x) = MNR
                        End If
                        itmX = New System.Windows.Forms.ListViewItem(rCont, XImageKey)
                        retArr(iC - 1) = itmX

                        ' The tab-separated Tag is what Edit_Stamm and Update_ST_S5 split to find
                        ' the record and the card number.
                        itmX.Tag = StammNr & vbTab & KNR

                        ' The first row whose card number equals the incoming key is remembered as
                        ' a 0-based index; an empty card number never matches.
                        If pos_key = -1 Then

                            If KNR <> "" Then
                                If KNR = key Then pos_key = iC - 1

                            End If
                        End If


                    Next iC


                    If zz > 0 Then
                        ' All rows are added in one AddRange between BeginUpdate and EndUpdate, so
                        ' the list repaints only once.
                        lvMasterCards.BeginUpdate()
                        lvMasterCards.Items.AddRange(retArr)
                        lvMasterCards.EndUpdate()
                    End If

                    If pos_key >= 0 Then

                        CenterListItemIndex(lvMasterCards, pos_key)

                    End If

                End If

            End If  'Dataset vorhanden

        End If '!err

HoMa:

        cmdEsc.Enabled = True

        ' Edit mode allows OK with no selection because it saves all marked rows; pick mode needs
        ' exactly one selected card.
        If ShowEditMasterCards Then
            cmdOk.Enabled = True
        Else
            cmdOk.Enabled = (lvMasterCards.SelectCount = 1)
        End If

        ' Resetting the pointer to 0 is what lets FormClosing allow the form to close.
        MousePointer = 0 'vbDefault

    End Sub

    Private Sub mastercardF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' The guard keeps the column headers from being added a second time if Load runs again.
        If FormLoaded = False Then


            FormLoaded = True

            '===============================================================================
            '-------------------------------------------------------------------------------
            'lg-Texte in der momentanen Sprache laden
            '-------------------------------------------------------------------------------

            Call LoadFormSettings(Me)

            If ShowEditMasterCards Then

                Call LoadListViewSettings(Me, lvMasterCards)

                Me.Text = LG(1891)
                lvMasterCards.ContextMenuStrip = cmsEdit

                ' With no AcceptButton, Enter in the list reaches lvMasterCards_KeyPress and opens
                ' properties instead of pressing OK.
                Me.AcceptButton = Nothing


            Else

                Me.Text = LG(1892) & " ..."
            End If

            With lvMasterCards

                ' The headers are added in the same order Shown fills rCont: card number, name,
                ' serial number, device count, optional status, change date, change user, optional
                ' mandant.
                .ColumnHeaders.Add(LG(1893), 90) 'mastercard name
                .ColumnHeaders.Add(LG(120), 140) 'project name
                .ColumnHeaders.Add(LG(523), 90) 'project nr
                .ColumnHeaders.Add(LG(67), 56, HorizontalAlignment.Center) 'device cnt
                If ShowEditMasterCards Then
                    .ColumnHeaders.Add(LG(249), 64) 'inactive (yes/no)
                End If
                .ColumnHeaders.Add("Geändert am", 105)
                .ColumnHeaders.Add("Geändert von", 115)
                If ShowMandant Then
                    .ColumnHeaders.Add(LG(291), 46, HorizontalAlignment.Center)
                End If

                .FitColumnWidth0(1, 140)

            End With


            ' Menu item 0 is properties, item 1 inactivate and item 2 activate;
            ' lvMasterCards_Click enables items 1 and 2 by these positions.
            cmsEdit.Items.Item(0).Text = LG(416) 'properties
            cmsEdit.Items.Item(1).Text = LG(248)
            cmsEdit.Items.Item(2).Text = LG(249)

            frmFound.Text = LG(586)    '"==> Found"
            cmdOk.Text = LG(9)        'ok
            cmdEsc.Text = LG(10)       'cancel


        End If


        Exit Sub

    End Sub

    Private Sub mastercardF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing is refused while the pointer is not 0, that is, while Shown is still loading the
        ' list.
        If MousePointer <> 0 Then
            e.Cancel = True
            Return
        End If
        Call SaveFormSettings(Me)

        ' List view settings are saved only in edit mode, matching the load in mastercardF_Load.
        If ShowEditMasterCards Then
            Call SaveListViewSettings(Me, lvMasterCards)
        End If

    End Sub

    Private Sub mastercardF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' Clearing the flag lets a later Unload call skip closing a form that has already been
        ' disposed.
        FormLoaded = False

    End Sub


    ''' <summary>
    ''' Only the action opposite to the current status is offered: an active card enables inactivate
    ''' and disables activate, and any other status does the reverse.
    ''' </summary>
    Private Sub lvMasterCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvMasterCards.Click
        Dim itmX As ListViewItem

        If ShowEditMasterCards Then
            itmX = lvMasterCards.SelectedItem

            If Not itmX Is Nothing Then
                If itmX.SubItems.Item(4).Text = LG(70) Then 'Reactivate
                    cmsEdit.Items.Item(1).Enabled = True
                    cmsEdit.Items.Item(2).Enabled = False

                Else
                    cmsEdit.Items.Item(1).Enabled = False
                    cmsEdit.Items.Item(2).Enabled = True

                End If
            End If
        End If

    End Sub

    Private Sub lvMasterCards_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvMasterCards.DoubleClick

        ' A double-click confirms the selection in pick mode and opens the card's properties in
        ' edit mode.
        If Not ShowEditMasterCards Then

            cmdOk_Click(cmdOk, New System.EventArgs)

        Else
            Call tsmiProperties_Click(tsmiProperties, New System.EventArgs)
        End If

    End Sub

    Private Sub lvMasterCards_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvMasterCards.KeyPress

        If ShowEditMasterCards Then

            Dim KeyAscii As Integer = Asc(e.KeyChar)

            ' Enter is marked handled so that it does nothing further, and properties open only
            ' when a row is selected.
            If KeyAscii = System.Windows.Forms.Keys.Return Then

                e.Handled = True

                If lvMasterCards.SelectedItem IsNot Nothing Then

                    Call tsmiProperties_Click(tsmiProperties, New System.EventArgs)

                End If

            End If

        End If

    End Sub

    Private Sub lvMasterCards_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvMasterCards.SelectedIndexChanged
        ' Keeps OK enabled only while exactly one card is selected, matching the rule applied at
        ' the end of Shown.
        If Not ShowEditMasterCards Then
            cmdOk.Enabled = (lvMasterCards.SelectCount = 1)
        End If
    End Sub

    ''' <summary>
    ''' Find_lv runs the search on this list with the form's search window; findlvF_loaded is
    ''' reported back as True after the call.
    ''' </summary>
    Private Sub lvMasterCards_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvMasterCards.xStartFind

        Call Find_lv(Me, f, Me.lvMasterCards, FindNext)
        findlvF_loaded = True

    End Sub

    Private Sub tsmiProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiProperties.Click

        'Eigenschaften der markierten Mastercard bearbeiten
        '------------------------

        Dim itmX As ListViewItem
        Dim StammNr As Integer

        itmX = lvMasterCards.SelectedItem

        ' The record is edited first and then re-read, so the row shows the changes that were
        ' saved.
        If Not itmX Is Nothing Then

            Call Edit_Stamm(itmX.Tag, StammNr) 'zuerst den Datensatz aus der DB lesen

            Call Refresh_Stamm(StammNr, itmX)

        End If

    End Sub

    Private Sub tsmiInactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiInactivate.Click

        Dim itmX As ListViewItem

        itmX = lvMasterCards.SelectedItem

        If Not itmX Is Nothing Then

            ' Only cards programmed on no device can be inactivated. LTrim removes any leading
            ' spaces in the device count before it is compared with "0".
            If LTrim(itmX.SubItems.Item(3).Text) = "0" Then

                'inactivate

                itmX.SubItems.Item(4).Text = LG(1420)
                ' The change is only marked here; it reaches the database when OK runs
                ' Update_ST_S5.
                itmX.SubItems.Item(4).Tag = "update"
                itmX.ImageIndex = 1

            Else

                MsgBox1(LG(1262) & vbNewLine & _
                        "(" & _
                        LG(1055) & "!)", _
                        MsgBoxStyle.Exclamation, "") 'Remove all device-projects from this mastercard, before update

            End If

        End If

        Exit Sub

    End Sub

    Private Sub tsmiActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiActivate.Click

        Dim itmX As ListViewItem

        itmX = lvMasterCards.SelectedItem

        If Not itmX Is Nothing Then

            ' Reactivation applies only to rows that currently show the inactive text; any other
            ' row just beeps.
            If itmX.SubItems.Item(4).Text = LG(1420) Then

                itmX.SubItems.Item(4).Text = LG(70)
                ' Marks the row for cmdOk_Click, which writes ST_S5=0 if the stored value differs.
                itmX.SubItems.Item(4).Tag = "update"
                itmX.ImageIndex = 0

            Else

                Beep()

            End If

        End If

        Exit Sub

    End Sub
End Class
