' Shows a modal Yes/No question with the same layout logic as the one-button message. It reads
' caption, text and style from MsgInfo. Each button writes its answer to MsgInfo.mbRes and sets
' DialogResult, which closes the form. Load presets mbRes to Cancel, so an answer is recorded only
' by a button click. With DefaultButton2, the tab order is swapped so No comes first.
' Information-style questions close themselves after ten seconds, returning DialogResult No while
' mbRes remains Cancel.
Option Strict Off
Option Explicit On
Friend Class msgbox2F
    Inherits System.Windows.Forms.Form
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        MsgInfo.mbRes = MsgBoxResult.Yes
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub
    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        MsgInfo.mbRes = MsgBoxResult.No
        Me.DialogResult = System.Windows.Forms.DialogResult.No
    End Sub
    Private Sub msgbox2F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim [cType] As Integer
        Dim l As Integer
        Dim t As Integer
        Dim w As Integer
        Dim h As Integer
        Dim rWidth As Integer
        Dim rHeight As Integer
        Me.Text = MsgInfo.cpt
        Timer1.Enabled = False
        [cType] = (MsgInfo.mbStyle And &HF0)
        Select Case [cType]
            Case &H10 'Critical Message
                pic1.Image = img1.Images.Item(3)
            Case &H20 'Query
                pic1.Image = img1.Images.Item(4)
            Case &H30 'Warning Message
                pic1.Image = img1.Images.Item(5)
            Case &H40 'Information Message
                pic1.Image = img1.Images.Item(6)
                Timer1.Interval = 10000
                Timer1.Enabled = True
        End Select
        ' Tests the DefaultButton2 bit. TabIndex 0 puts No first in tab order, so it normally
        ' receives focus when the form opens.
        If (MsgInfo.mbStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
            cmdYes.TabIndex = 1
            cmdNo.TabIndex = 0
        End If
        lblText.Text = MsgInfo.txt
        l = CTwipsX(Me.lblText.Left)
        w = CTwipsX(Me.lblText.Width)
        rWidth = l + w + 400
        If CTwipsX(Me.Width) < rWidth Then
            Width = CPixelsX(rWidth)
        End If
        t = CTwipsY(Me.lblText.Top)
        w = CTwipsY(Me.cmdYes.Top)
        h = CTwipsY(Me.lblText.Height)
        rHeight = CTwipsY(Me.Height)
        ' Growth is measured against the Yes button's top. The form grows only when the text
        ' reaches within 200 twips of it.
        If t + h > w - 200 Then
            l = t + h + 1200 - rHeight
            If l > 0 Then
                Height = CPixelsY(CTwipsY(Me.Height) + l)
            End If
        End If
        CenterForm(Me)
        ' Texts 38 and 39 come from lg, so LoadTextFile must have filled it before this form is
        ' shown.
        cmdYes.Text = lg(38)
        cmdNo.Text = lg(39)
        ' Preset after layout, so closing without a button click reports Cancel.
        MsgInfo.mbRes = MsgBoxResult.Cancel
    End Sub
    Private Sub msgbox2F_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False
        pic1.Image = Nothing
        lblText.Text = ""
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        ' A timeout is treated as No for DialogResult only, and mbRes is left at Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.No
    End Sub
End Class
