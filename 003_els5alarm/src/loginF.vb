Option Strict Off
Option Explicit On
' The login that F11 opens before the event setup (alarmviewF.Timer2_Tick): the user connects
' to the database with name and password; LoginOk and bediener tell the
' caller. The connection is closed again at once, so the poll (which waits while UserConnected)
' goes on; the setup writes through the program's own connection.
Friend Class loginF
    Inherits System.Windows.Forms.Form
    Friend WithEvents txtUserName As New TextBox
    Friend WithEvents txtPassword As New TextBox
    Friend WithEvents cmdOk As New Button
    Friend WithEvents cmdEsc As New Button

    Public Sub New()
        Dim lblUser As New Label, lblPassword As New Label
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 110)
        lblUser.SetBounds(10, 14, 90, 20) : txtUserName.SetBounds(105, 10, 185, 20)
        lblPassword.SetBounds(10, 44, 90, 20) : txtPassword.SetBounds(105, 40, 185, 20)
        txtPassword.UseSystemPasswordChar = True
        cmdOk.SetBounds(105, 75, 90, 25) : cmdEsc.SetBounds(200, 75, 90, 25)
        Text = lg(62)
        lblUser.Text = lg(63)
        lblPassword.Text = lg(64)
        cmdOk.Text = lg(37)
        cmdEsc.Text = lg(40)
        Controls.AddRange(New Control() {lblUser, txtUserName, lblPassword, txtPassword, cmdOk, cmdEsc})
        AcceptButton = cmdOk
        CancelButton = cmdEsc
        LoginOk = False
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
        Dim yUserName As String, BadLogin As Boolean
        yUserName = UCase(Trim(txtUserName.Text))
        If yUserName = "" Then
            Beep()
            xSetFocus(txtUserName)
            Exit Sub
        End If
        UserConnName = "AlarmUserCon"
        If ConnectAsUser(yUserName, Trim(txtPassword.Text), IGNORE_INVALID_LOGIN, BadLogin) Then
            DisconnectUser()
            bediener = yUserName
            LoginOk = True
            Close()
        Else
            MsgBox1(lg(65), MsgBoxStyle.Exclamation, "")
            xSetFocus(txtPassword)
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdEsc.Click
        Close()
    End Sub
End Class
