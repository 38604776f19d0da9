' Shows a one-button message dialog whose caption, text and style come from the shared MsgInfo
' record, and whose result goes back through MsgInfo.mbRes. Load picks the icon, widens and
' heightens the form to fit the text, centres it and presets mbRes to Cancel. The OK button then
' overwrites that with Ok. Information-style messages also start a timer whose tick closes the
' dialog on its own.
Option Explicit On 

#Region "Global Imports"
Imports els5alarm.ALARM1

#End Region

#Region "Class"
Friend Class msgbox1F
    Inherits System.Windows.Forms.Form
#End Region

#Region "==== Events ===="
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        MsgInfo.mbRes = MsgBoxResult.Ok
    End Sub

    Private Sub msgbox1F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim aux As Integer
        Dim formHeight As Integer
        Dim deltaH As Integer
        Dim lineHeight As Integer
        Dim cmdTop As Integer
        Dim labTop As Integer
        Dim labHeight As Integer
        Dim labRight As Integer
        Dim formWidth As Integer
        Dim formRight As Integer
        '
        Me.Text = MsgInfo.cpt
        Me.Timer1.Enabled = False
        '
        aux = MsgInfo.mbStyle And &HF0 '<--- msgbox style
        Select Case aux
            Case MsgBoxStyle.Critical
                pic1.Image = img1.Images.Item(3)
            Case MsgBoxStyle.Question
                pic1.Image = img1.Images.Item(4)
            Case MsgBoxStyle.Exclamation
                pic1.Image = img1.Images.Item(5)
            Case MsgBoxStyle.Information
                pic1.Image = img1.Images.Item(6)
                ' Only Information messages auto-close, 10000 ms after loading.
                Me.Timer1.Interval = 10000
                Me.Timer1.Enabled = True
        End Select
        '
        '== Modify form (try max size)
        Me.lblText.Text = MsgInfo.txt
        labRight = CTwipsX(Me.lblText.Left) + CTwipsX(Me.lblText.Width)
        ' Adds 400 twips of margin right of the label; the form is only ever widened here, never
        ' narrowed.
        formRight = labRight + 400
        formWidth = CTwipsX(Me.Width)
        If formWidth < formRight Then
            Me.Width = CPixelsX(formRight)
        End If
        '
        '== Modify form (!max size)
        labTop = CTwipsY(Me.lblText.Top)
        cmdTop = CTwipsY(Me.cmdOk.Top)
        lineHeight = CTwipsY(Me.lblText.Height)
        formHeight = CTwipsY(Me.Height)
        ' Example: label top 300 and height 2000 against button top 1800 gives 2300 > 1600, so the
        ' target is 3500, and a 3000-high form grows by 500.
        If labTop + lineHeight > cmdTop - 200 Then
            labHeight = labTop + lineHeight + 1200
            deltaH = labHeight - formHeight
            If deltaH > 0 Then
                Me.Height = CPixelsY(CTwipsY(Me.Height) + deltaH)
            End If
        End If
        '
        '== Locate in screen
        CenterForm(Me)
        '
        '== set captions
        Me.cmdOk.Text = lg(37)
        '
        MsgInfo.mbRes = MsgBoxResult.Cancel
    End Sub

    Private Sub msgbox1F_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Stopping the timer keeps a pending tick from acting on a form that is already closing.
        Me.Timer1.Enabled = False
        Me.pic1.Image = Nothing
        Me.lblText.Text = ""
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Me.Timer1.Enabled = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
#End Region

End Class
