' Shows a modal one-button message. It reads caption, text and style from the shared MsgInfo and
' writes the answer back to MsgInfo.mbRes. On load it picks an icon from the style, grows the form
' to fit the text, centres it and labels the button from lg(37). Information messages close
' themselves after ten seconds.
Option Strict Off
Option Explicit On
Friend Class msgbox1F
    Inherits System.Windows.Forms.Form
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        MsgInfo.mbRes = MsgBoxResult.Ok
    End Sub
    Private Sub msgbox1F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim [cType] As Integer
        Dim l As Integer
        Dim t As Integer
        Dim w As Integer
        Dim h As Integer
        Dim rWidth As Integer
        Dim rHeight As Integer
        Me.Text = MsgInfo.cpt
        Timer1.Enabled = False
        ' The &HF0 mask keeps only the icon bits of the style. For example, Exclamation (&H30)
        ' shows image 5.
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
                ' 10000 ms is ten seconds.
                Timer1.Interval = 10000
                Timer1.Enabled = True
        End Select
        lblText.Text = MsgInfo.txt
        l = CTwipsX(Me.lblText.Left)
        w = CTwipsX(Me.lblText.Width)
        ' Sizes are in twips, leaving a 400-twip margin right of the label.
        rWidth = l + w + 400
        If CTwipsX(Me.Width) < rWidth Then
            Width = CPixelsX(rWidth)
        End If
        t = CTwipsY(Me.lblText.Top)
        w = CTwipsY(Me.cmdOk.Top)
        h = CTwipsY(Me.lblText.Height)
        rHeight = CTwipsY(Me.Height)
        ' For example, with the label at top 300 and height 1500 (end 1800), the OK top at 1400
        ' and the form at 2500, the text ends past 1200. The form then grows by 1800+1200-2500 =
        ' 500 twips.
        If t + h > w - 200 Then
            l = t + h + 1200 - rHeight
            If l > 0 Then
                Height = CPixelsY(CTwipsY(Me.Height) + l)
            End If
        End If
        CenterForm(Me)
        cmdOk.Text = lg(37) 'Ok
        ' Set last, so mbRes stays Cancel unless OK is clicked. A timer close also leaves Cancel.
        MsgInfo.mbRes = MsgBoxResult.Cancel
    End Sub
    Private Sub msgbox1F_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stopping the timer keeps it from firing after the form is closing.
        Timer1.Enabled = False
        pic1.Image = Nothing
        lblText.Text = ""
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
