''' <summary>
''' A four-button prompt (yes, yes to all, no, no to all) that takes its caption and message from
''' ELS5_FCT.MsgInfo and writes the chosen answer back to MsgInfo.mbRes. On Load it widens and
''' heightens the form to fit the message label, moves the buttons by the same amounts, and sets
''' their captions from ELS_5.LG. Every button sets DialogResult to Cancel, which closes a modally
''' shown form, so only mbRes tells the answers apart. FormLoaded keeps the Load setup from running
''' twice and is cleared on Disposed.
''' </summary>
Friend Class msgbox4F
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Records how the form is closing: ulLoading during setup, ulUser once shown, ulCancel after a
    ''' button click, ulUnload when Unload is called.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Sets the mode before Close, so it is already ulUnload when the closing events run.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        'DEB CSP
        ELS5_FCT.MsgInfo.mbRes = MsgBoxResult.No
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
        'FIN CSP
    End Sub


    Private Sub cmdNoAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _
		cmdNoAll.Click
        'DEB CSP
        ELS5_FCT.MsgInfo.mbRes = MsgBoxResult.Cancel
        ' No to all is reported as Cancel. This is the same value Load sets as the default, so it
        ' cannot be told apart from closing without a button.
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
        'FIN CSP
    End Sub


    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _
		cmdYes.Click
        'DEB CSP
        ELS5_FCT.MsgInfo.mbRes = MsgBoxResult.Yes
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
        'FIN CSP
    End Sub


    Private Sub cmdYesAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _
		cmdYesAll.Click
        'DEB CSP
        ELS5_FCT.MsgInfo.mbRes = 8 'YES TO ALL
        ' The value 8 lies outside MsgBoxResult, whose Yes is 6 and No is 7, so yes to all gets a
        ' code of its own.
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
        'FIN CSP
    End Sub


    Private Sub msgbox4F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Moves the mode from ulLoading to ulUser once setup is over and the form is visible.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub


    Private Sub msgbox4F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        '------------------------------------------------------------------
        '   DEB CSP 08-04-2010 : gestion instance unique des fenêtres
        '   (double affichage de la fenêtre)
        '------------------------------------------------------------------
        If Not FormLoaded Then
            ' The flag is set first, so a repeated Load on this instance skips the resize and the
            ' button shifts instead of applying them twice.
            FormLoaded = True
            '   FIN CSP 08-04-2010

            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            CenterToScreen()

            '------------------------------------------------------------------------
            With Me
                .Text = ELS5_FCT.MsgInfo.cpt

                .lblText.Text = ELS5_FCT.MsgInfo.txt

                ' Positions are converted to twips so that the fixed margins (400, 200, 1365) are
                ' in twips, and results are converted back with CPixelsX/CPixelsY.
                Dim xLeft As Integer = ELS5_FCT.CTwipsX(Me.lblText.Left)
                Dim xWid As Integer = ELS5_FCT.CTwipsX(.lblText.Width)
                Dim deltax As Integer
                Dim xFinLbl As Integer = xLeft + xWid + 400
                Dim xFinFrm As Integer = ELS5_FCT.CTwipsX(.Width)
                Dim yTop As Integer
                Dim yWid As Integer
                ' Example: label left 200 and width 5000 give xFinLbl 5600. With a form width of
                ' 4800, the form grows to 5600 and deltax = 800 \ 2 = 400, so each button moves
                ' 400 right and stays centred.
                If xFinFrm < xFinLbl Then
                    .Width = ELS5_FCT.CPixelsX(xFinLbl)
                    deltax = (xFinLbl - xFinFrm) \ 2
                    'remonte le bouton à la position finale (lorsque aligné bas)
                    .cmdYes.Left = ELS5_FCT.CPixelsX(ELS5_FCT.CTwipsX(.cmdYes.Left) + deltax)
                    .cmdYesAll.Left = ELS5_FCT.CPixelsX(ELS5_FCT.CTwipsX(.cmdYesAll.Left) + deltax)
                    .cmdNo.Left = ELS5_FCT.CPixelsX(ELS5_FCT.CTwipsX(.cmdNo.Left) + deltax)
                    .cmdNoAll.Left = ELS5_FCT.CPixelsX(ELS5_FCT.CTwipsX(.cmdNoAll.Left) + deltax)
                End If

                Dim yFinLbl As Integer
                Dim deltay As Integer
                yTop = ELS5_FCT.CTwipsY(lblText.Top)
                Dim HBt As Integer = ELS5_FCT.CTwipsY(cmdYes.Top)
                yWid = ELS5_FCT.CTwipsY(.lblText.Height)
                Dim yFinFrm As Integer = ELS5_FCT.CTwipsY(.Height)
                ' Resizing applies only when the label's bottom comes within 200 twips of cmdYes.
                ' Example: top 300 plus height 2000 is 2300, which exceeds 1800 - 200. That gives
                ' yFinLbl 3665, and a 3000-high form gives deltay 665.
                If yTop + yWid > HBt - 200 Then
                    yFinLbl = yTop + yWid + 1365
                    deltay = yFinLbl - yFinFrm
                    ' If the form is already tall enough, deltay is zero or negative and nothing
                    ' moves.
                    If deltay > 0 Then
                        .Height = ELS5_FCT.CPixelsY(ELS5_FCT.CTwipsY(Me.Height) + deltay)
                        'descend le bouton à la position finale
                        .cmdYes.Top = ELS5_FCT.CPixelsY(ELS5_FCT.CTwipsY(cmdYes.Top) + deltay)
                        .cmdYesAll.Top = ELS5_FCT.CPixelsY(ELS5_FCT.CTwipsY(cmdYesAll.Top) + deltay)
                        .cmdNo.Top = ELS5_FCT.CPixelsY(ELS5_FCT.CTwipsY(cmdNo.Top) + deltay)
                        .cmdNoAll.Top = ELS5_FCT.CPixelsY(ELS5_FCT.CTwipsY(cmdNoAll.Top) + deltay)
                    End If
                End If
                '------------------------------------------------------------------------
                .cmdYes.Text = ELS_5.LG(1036)
                .cmdYesAll.Text = ELS_5.LG(1037)
                .cmdNo.Text = ELS_5.LG(1038)
                .cmdNoAll.Text = ELS_5.LG(1039)

                ' Set after the layout, so a close that clicks no button leaves Cancel as the
                ' answer.
                ELS5_FCT.MsgInfo.mbRes = MsgBoxResult.Cancel
            End With

            '------------------------------------------------------------------
            '   DEB CSP 08-04-2010 : gestion instance unique des fenêtres
            '   (double affichage de la fenêtre)
            '------------------------------------------------------------------
        End If
        '------------------------------------------------------------------
        '   FIN CSP 08-04-2010
        '------------------------------------------------------------------
    End Sub


    ''' <summary>
    ''' Clears the guard when the form is disposed.
    ''' </summary>
    Private Sub msgbox4F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        '------------------------------------------------------------------
        '   DEB CSP 08-04-2010 : gestion instance unique des fenêtres
        '   (double affichage de la fenêtre)
        '------------------------------------------------------------------
        FormLoaded = False
        '------------------------------------------------------------------
        '   FIN CSP 08-04-2010
        '------------------------------------------------------------------
    End Sub

End Class
