''' <summary>
''' The screen of the gateway outside debug mode (pelsazoF itself sits off-screen): an info line,
''' a middle text with an optional progress bar, and an error line. A text given a duration in ms
''' is cleared after it; -1 keeps it.
''' </summary>
Public Class touchscreenF
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblInfo As New Label With {.Dock = DockStyle.Top, .Height = 60, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly lblMiddle As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly pgb As New ProgressBar With {.Dock = DockStyle.Bottom, .Style = ProgressBarStyle.Marquee, .Visible = False}
    Private ReadOnly lblError As New Label With {.Dock = DockStyle.Bottom, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter}
    Private WithEvents InfoTimer As New Timer
    Private WithEvents MiddleTimer As New Timer

    Public Sub New()
        Text = AppTitle
        Size = New Size(800, 480)
        Controls.AddRange(New Control() {lblMiddle, pgb, lblError, lblInfo})
    End Sub

    Public Sub SetInfoLabel(ByVal txt As String, ByVal xduration As Integer, ByVal FontHeight As Integer)
        lblInfo.Font = New Font(lblInfo.Font.FontFamily, FontHeight, GraphicsUnit.Pixel)
        lblInfo.Text = txt
        StartTimer(InfoTimer, xduration)
    End Sub

    Public Sub SetMiddleLabel(ByVal txt As String, ByVal xduration As Integer, ByVal DisplayProgressBar As Boolean, ByVal xColor As Color)
        lblMiddle.ForeColor = xColor
        lblMiddle.Text = txt
        pgb.Visible = DisplayProgressBar
        StartTimer(MiddleTimer, xduration)
    End Sub

    Public Sub SetErrorLabel(ByVal txt As String, ByVal DoBeep As Boolean, ByVal IsError As Boolean)
        lblError.ForeColor = If(IsError, Color.Red, Color.DarkGreen)
        lblError.Text = txt
        If DoBeep Then Beep()
    End Sub

    Private Sub StartTimer(ByVal t As Timer, ByVal xduration As Integer)
        t.Enabled = False
        If xduration > 0 Then
            t.Interval = xduration
            t.Enabled = True
        End If
    End Sub

    Private Sub InfoTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles InfoTimer.Tick
        InfoTimer.Enabled = False
        lblInfo.Text = ""
    End Sub

    Private Sub MiddleTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MiddleTimer.Tick
        MiddleTimer.Enabled = False
        lblMiddle.Text = ""
        pgb.Visible = False
    End Sub

    Private Sub touchscreenF_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        touchscreenF_loaded = True
    End Sub

    Private Sub touchscreenF_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        touchscreenF_loaded = False
    End Sub

End Class
