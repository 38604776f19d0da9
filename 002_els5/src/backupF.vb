''' <summary>
''' Waits while the backup tool that BACKUP.DbBackup / MS_DbBackup started is running. Its window
''' handle comes in through Tag; when the window is gone the backup has finished and the dialog
''' returns OK, so the caller journalizes it and shows the tool's log. Cancel stops waiting only.
''' </summary>
Friend Class backupF
    Inherits System.Windows.Forms.Form

    Public Sub Unload()
        Timer1.Enabled = False
        Me.Close()
    End Sub

    Private Sub backupF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ELS_5.backupF_loaded = True
        Me.Text = ELS_5.LG(959)
        cmdEsc.Text = ELS_5.LG(10)
    End Sub

    Private Sub backupF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        lblInfo.Text = ELS_5.LG(959) & " ..."
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If DECLARES.IsWindow(CInt(ELS5_FCT.valI(CStr(Me.Tag), False))) = 0 Then
            Timer1.Enabled = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Timer1.Enabled = False
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub backupF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ELS_5.backupF_loaded = False
    End Sub

End Class
