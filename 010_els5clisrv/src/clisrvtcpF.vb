''' <summary>
''' Main form of els5clisrv. It writes the start and the end of the program into the day's log
''' file, and the challenge for a client login: a mixed random number, encoded by Encode32.
''' UnloadTimer closes the program; CLISRV_FCT arms it after a log or folder error.
''' </summary>
Public Class clisrvtcpF
    Inherits System.Windows.Forms.Form

    Public WithEvents UnloadTimer As New System.Windows.Forms.Timer

    Private Sub clisrvtcpF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim CtrlSock As CtrlSockType
        Dim Aes As New AES128

        Me.Text = AppTitle
        If Not LogLine(TagDatumZeit() & " " & AppTitle & " " & lg(2)) Then Exit Sub
        CtrlSock.RandomNumber = RandomNumberMix(CreateRandomNumber(16))
        LogLine(USINGX.using1S(lg(4), Encode32(CtrlSock.RandomNumber, Aes.Key(True))))
    End Sub

    Private Sub clisrvtcpF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        LogLine(TagDatumZeit() & " " & AppTitle & " " & lg(3))
    End Sub

    Private Function LogLine(ByVal s As String) As Boolean
        Dim errDesc As String = ""
        LogLine = WriteLogFile(s & vbCrLf, errDesc)
        ' Ein Schreibfehler ist schon gemeldet, ein Fehler beim Öffnen nur in errDesc.
        If Not LogLine AndAlso Not UnloadTimer.Enabled Then
            MsgBoxDbg(errDesc, MsgBoxStyle.Exclamation)
        End If
    End Function

    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Me.Close()
    End Sub

End Class
