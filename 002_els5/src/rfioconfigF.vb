''' <summary>
''' IO box of an RF NetManager (deviceF's RF NetManager tab, button cmdRFIO2): the names of its
''' outputs, kept in quadalin.IO_Device_OutputDesc as conf_zmF keeps them for the zone modules;
''' the line service and the rights dialogs show them.
''' </summary>
Friend Class rfioconfigF
    Private Const RFIO_OUTPUTS As Integer = 4

    Private txtOut(RFIO_OUTPUTS) As TextBox
    Private FrmBusy As Boolean

    Private Sub QueryOutputDesc()
        Dim i As Integer
        Dim nullF As Boolean
        For i = 1 To RFIO_OUTPUTS
            txtOut(i).Text = Get_Field("quadalin.IO_Device_OutputDesc", "Beschreibung", WhereDeviceNr(device.DeviceNr) & " and Ausgang=" & i, nullF, False)
            txtOut(i).Tag = txtOut(i).Text
        Next
    End Sub

    ''' <summary>
    ''' Unchanged names skip the database. Otherwise all names of the device are deleted and
    ''' written again, and the change is journalled on the device.
    ''' </summary>
    Private Function AssignOutputDesc() As Boolean
        Dim i As Integer
        Dim Changed, done As Boolean
        Dim sql As String
        Const tabname As String = "quadalin.IO_Device_OutputDesc"
        For i = 1 To RFIO_OUTPUTS
            txtOut(i).Text = CheckSql(txtOut(i).Text, True)
            Changed = Changed Or (txtOut(i).Text <> CStr(txtOut(i).Tag))
        Next
        If Not Changed Then Return True
        sql = using2S("delete from # where DeviceNr=#", tabname, CStr(device.DeviceNr))
        If Not SQL_ExecDeleteStatement(tabname, "", "", sql, 100, done, "", -1, False) Then GoTo Failed
        For i = 1 To RFIO_OUTPUTS
            sql = using2S("insert into # values (#)", tabname, device.DeviceNr & "," & i & "," & AddHk(txtOut(i).Text))
            If Not SQL_ExecInsertStatement(tabname, "", "", sql, 0, done, "", -1, False) Then GoTo Failed
        Next
        If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), Get_LeserName50(device.DeviceNr) & " : " & LG(1276), bediener, device.DeviceMndt, True) Then GoTo Failed
        For i = 1 To RFIO_OUTPUTS
            txtOut(i).Tag = txtOut(i).Text
        Next
        Return True
Failed:
        Rollback()
        Return False
    End Function

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        FrmBusy = True
        Me.Cursor = Cursors.WaitCursor
        Dim ok As Boolean = AssignOutputDesc()
        Me.Cursor = Cursors.Default
        FrmBusy = False
        If ok Then Me.Close()
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub

    Private Sub rfioconfigF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        FrmBusy = True
        QueryOutputDesc()
        FrmBusy = False
        xSetFocus(txtOut(1), False)
    End Sub

    Private Sub rfioconfigF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim lbl As Label
        Icon = deviceF.Icon
        Text = LG(494) & " - " & device.DeviceDesc
        frmX.Text = LG(1276)
        ' One row an output, 24 pixels apart.
        For i = 1 To RFIO_OUTPUTS
            lbl = New Label With {.Text = CStr(i) & " :", .Left = 10, .Top = 24 * i - 4, .Width = 30}
            txtOut(i) = New TextBox With {.Left = 44, .Top = 24 * i - 6, .Width = 260, .MaxLength = 40, .TabIndex = i}
            frmX.Controls.Add(lbl)
            frmX.Controls.Add(txtOut(i))
        Next
        frmX.Height = 24 * RFIO_OUTPUTS + 20
        Me.ClientSize = New Size(Me.ClientSize.Width, frmX.Bottom + 42)
        CenterToParent()
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub rfioconfigF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is blocked while the database is read or written.
        If FrmBusy Then BeepZ() : e.Cancel = True
    End Sub
End Class
