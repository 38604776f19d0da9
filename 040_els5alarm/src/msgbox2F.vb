' Shows a Yes/No message dialog driven by the shared MsgInfo record. Caption, text and style go
' in, and the chosen answer comes back in MsgInfo.mbRes while also setting the form's
' DialogResult. Load selects the icon, applies the second-default-button flag, fits the form to
' the text, centres it and presets mbRes to Cancel, which each button then overwrites.
' Information-style messages start a 10-second timer whose tick closes the dialog as No.
Option Explicit On 

#Region "Global Imports"
Imports els5alarm.ALARM1

#End Region

#Region "Class"
Friend Class msgbox2F
    Inherits System.Windows.Forms.Form
#End Region

#Region "==== Events ===="
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        ' Sets both the shared result and DialogResult; assigning DialogResult closes the form
        ' when it is shown modally.
        MsgInfo.mbRes = MsgBoxResult.Yes
        Me.DialogResult = Windows.Forms.DialogResult.Yes
    End Sub

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        MsgInfo.mbRes = MsgBoxResult.No
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Sub

    Private Sub msgbox2F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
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
                Me.Timer1.Interval = 10000
                Me.Timer1.Enabled = True
        End Select
        '
        If (MsgInfo.mbStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
            Me.cmdYes.TabIndex = 1
            Me.cmdNo.TabIndex = 0
        End If
        '
        '== Modify form (try max size)
        Me.lblText.Text = MsgInfo.txt
        labRight = CTwipsX(Me.lblText.Left) + CTwipsX(Me.lblText.Width)
        formRight = labRight + 400
        formWidth = CTwipsX(Me.Width)
        If formWidth < formRight Then
            Me.Width = CPixelsX(formRight)
        End If
        '
        '== Modify form (!max size)
        labTop = CTwipsY(Me.lblText.Top)
        cmdTop = CTwipsY(Me.cmdYes.Top)
        lineHeight = CTwipsY(Me.lblText.Height)
        formHeight = CTwipsY(Me.Height)
        ' The form grows only when the label's bottom comes within 200 twips of the buttons. It is
        ' then made tall enough for the label bottom plus 1200 twips, so a bottom at 2300 needs a
        ' 3500-high form.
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
        Me.cmdYes.Text = lg(38)
        Me.cmdNo.Text = lg(39)
        '
        MsgInfo.mbRes = MsgBoxResult.Cancel
    End Sub

    Private Sub msgbox2F_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Timer1.Enabled = False
        Me.pic1.Image = Nothing
        Me.lblText.Text = ""
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Me.Timer1.Enabled = False
        ' A timeout closes the dialog with the same DialogResult as the No button; mbRes is not
        ' set here.
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Sub
#End Region

End Class
