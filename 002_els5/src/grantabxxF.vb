Option Strict Off
Option Explicit On

''' <summary>
''' Outputs A and B of one person on each ELS pro BasicStandard reader (4D, 4F) the person has a
''' right on: the person-side counterpart of grantabF, opened by stammF's "A-B" button. The
''' outputs are kept in Device_Rechte.sBytes as grantabF keeps them: 1 = A, 2 = B, any other
''' value = both.
''' </summary>
Friend Class grantabxxF
    Inherits System.Windows.Forms.Form

    Private Const COL_A As Integer = 4
    Private Const COL_B As Integer = 5

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private StammNr As Integer
    Private MandantNr As Integer
    Private FormLoaded As Boolean
    Private Busy As Boolean

    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        StammNr = 0
        MandantNr = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

    Public Sub Set_StammNr_MandantNr(ByVal StammNrX As Integer, ByVal MandantNrX As Integer)
        StammNr = StammNrX
        MandantNr = MandantNrX
    End Sub

    ''' <summary>
    ''' One row a reader: description, number, reader, time zone, A, B. The stored sBytes go into
    ''' the row's Tag, so OK writes only the rows that were changed.
    ''' </summary>
    Private Function Get_ABRights_fg() As Boolean
        Dim xRd(,) As String
        Dim Tab, Felder, Where As String
        Dim xcnt, RowCnt, i, sBytes As Integer
        Dim DbError, EOFX As Boolean

        Tab = "quadalin.VDevice_Rechte"
        Felder = "Device_Beschreibung,DeviceNr,LeserNr,ZeitzonenNr,sBytes"
        Where = " where StammNr=" & StammNr & " and DeviceTyp in ('4D','4F')"
        MandantSelectX1(MandantNr, Tab, Where)
        xcnt = Get_Count(Tab, Where, 0, DbError)
        If DbError Then Exit Function
        If xcnt = 0 Then xcnt = 1
        ReDim xRd(xcnt, 5)
        If Not ReadXRowsXFields(Tab, Felder, Where, "order by Device_Beschreibung,LeserNr,DeviceNr", 5, xcnt, xRd, 100, RowCnt, EOFX, 0, 0) Then Exit Function

        With fg1
            .Columns.Clear()
            .Columns.Add("c0", LG(255)) '"Bezeichnung"
            .Columns.Add("c1", LG(169)) '"Nummer"
            .Columns.Add("c2", leser)
            .Columns.Add("c3", LG(539)) '"Zeitzone"
            .Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = LG(1452)})
            .Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = LG(1453)})
            .Columns(0).Width = 150
            For i = 0 To 3
                .Columns(i).ReadOnly = True
                .Columns(i).DefaultCellStyle.BackColor = Color.Linen
            Next i
            For i = 1 To 5
                .Columns(i).Width = 50
            Next i
            .Rows.Clear()
            For i = 1 To RowCnt
                sBytes = valHexStrI(xRd(i, 5))
                If sBytes < 1 Or sBytes > 2 Then sBytes = 3
                .Rows.Add(xRd(i, 1), xRd(i, 2), xRd(i, 3), xRd(i, 4), (sBytes And 1) = 1, (sBytes And 2) = 2)
                .Rows(i - 1).Tag = sBytes
            Next i
        End With
        Get_ABRights_fg = True
    End Function

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim r, sBytes, DeviceNr, Mand, UpdateCount As Integer
        Dim DbError As Boolean

        If Busy Then Exit Sub
        Busy = True
        Cursor = Cursors.WaitCursor
        fg1.EndEdit()
        For r = 0 To fg1.Rows.Count - 1
            sBytes = 0
            If CBool(fg1.Item(COL_A, r).Value) Then sBytes = sBytes Or 1
            If CBool(fg1.Item(COL_B, r).Value) Then sBytes = sBytes Or 2
            If sBytes <> CInt(fg1.Rows(r).Tag) Then
                DeviceNr = valI(CStr(fg1.Item(1, r).Value), False)
                Mand = Get_Device_Mandant(DeviceNr, DbError)
                If DbError Then GoTo ErrorHandler
                ' Both outputs (3) are stored as 0, which reads back as both.
                If sBytes > 2 Then sBytes = 0
                If Not Update_Device_Rechte_OEM(StammNr, DeviceNr, 0, 0, 0, 0, 0, 0, 0, sBytes, 0, bediener, Mand, False, True, False) Then GoTo ErrorHandler
                UpdateCount = UpdateCount + 1
            End If
        Next r
        If UpdateCount > 0 Then
            If Not Commit() Then GoTo ErrorHandler
        End If
        Cursor = Cursors.Default
        Busy = False
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
        ' The dialog stays open after the rollback.
ErrorHandler:
        Rollback()
        Cursor = Cursors.Default
        Busy = False
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        If Busy Then
            DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' At least one output stays on: clearing one while the other is clear sets the other, as in
    ''' grantabF.
    ''' </summary>
    Private Sub fg1_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles fg1.CellValueChanged
        If e.RowIndex < 0 Or e.ColumnIndex < COL_A Then Exit Sub
        If Not CBool(fg1.Item(COL_A, e.RowIndex).Value) AndAlso Not CBool(fg1.Item(COL_B, e.RowIndex).Value) Then
            fg1.Item(If(e.ColumnIndex = COL_A, COL_B, COL_A), e.RowIndex).Value = True
        End If
    End Sub

    Private Sub fg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg1.CurrentCellDirtyStateChanged
        ' A check box cell reports its value at once, not only when the cell is left.
        If fg1.IsCurrentCellDirty Then fg1.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub grantabxxF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 AndAlso Not (e.Shift Or e.Control Or e.Alt) Then els5F.ShowHelpContextID(0)
    End Sub

    Private Sub grantabxxF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Cursor = Cursors.WaitCursor
        Me.Refresh()
        If Not Get_ABRights_fg() Then
            Cursor = Cursors.Default
            Close()
            Exit Sub
        End If
        frm1.Text = CStr(Me.Tag)
        cmdOk.Enabled = fg1.Rows.Count > 0
        cmdEsc.Enabled = True
        Cursor = Cursors.Default
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub grantabxxF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        CenterToParent()
        Text = Format2(LG(380), LG(1452) & " - " & LG(1453))
        frm1.Text = ""
        cmdOk.Text = LG(97) ' "Ok"
        cmdEsc.Text = LG(10) ' "&Cancel"
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
    End Sub

    Private Sub grantabxxF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser AndAlso Busy Then
            BeepZ()
            e.Cancel = True
        End If
    End Sub

    Private Sub grantabxxF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

End Class
