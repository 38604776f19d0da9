Option Compare Text

''' <summary>
''' Picks a department (Feld3 of the persons of the current type) from the values already in use.
''' stammF.cmdAbt and optionstammF.cmdXX hand the current text in through Tag and take
''' lstFound's selected entry on OK.
''' </summary>
Friend Class abteilungF
    Inherits System.Windows.Forms.Form

    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    Private LastStammTyp As String
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Public Sub Unload()
        LastStammTyp = ""
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the list with each non-empty Feld3 of the current person type once, sorted.
    ''' </summary>
    Private Sub Search_Feld3()
        Dim result(,) As String
        Dim Count, CntRows, i As Integer
        Dim Done, NoAktiv As Boolean
        Dim WhereClause As String

        lstFound.Clear()
        Me.Refresh()
        LastStammTyp = ELS_5.stamm.StammTyp.Value
        Me.Text = USINGX.using1S(ELS_5.LG(585), ELS_5.xFeld(CInt(ELS5_FCT.valI(LastStammTyp, False)), 3))

        Count = ELS_5.Get_Count("quadalin.VStamms", "", ELS_5.MAX_PERSON, NoAktiv)
        If NoAktiv Then Exit Sub
        ReDim result(Count, 1)
        WhereClause = USINGX.using1S("where StammTyp='#' and not (Feld3 is null or Feld3 = '')", LastStammTyp)
        ELS_5.CheckMandant = True
        If Not ELS_5.ReadXRowsXFields("quadalin.VStamms", "Feld3", WhereClause, "group by Feld3 order by Feld3", 1, Count, result, 100, CntRows, Done, 0, 0) Then Exit Sub
        For i = 1 To CntRows
            lstFound.AddItem(result(i, 1))
        Next
        If lstFound.ListCount = 1 Then lstFound.ListIndex = 0
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
        ' OK without a selection behaves like Cancel, so the callers never read index -1.
        If lstFound.ListIndex < 0 Then
            cmdEsc_Click(cmdEsc, eventArgs)
            Exit Sub
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub abteilungF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles Me.KeyDown
        If eventArgs.KeyCode = Keys.F1 AndAlso Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            els5F.ShowHelpContextID(0)
        End If
    End Sub

    Private Sub abteilungF_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        If ELS_5.abteilungF_loaded Then Exit Sub
        ELS_5.abteilungF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        ' The list opens below the button that called it.
        If ActiveForm IsNot Nothing Then
            Select Case ActiveForm.Name
                Case "stammF"
                    Dim sF As stammF = stammF
                    Me.SetBounds(sF.Left + CInt(sF.txtEdit(0).Left), sF.Top + CInt(sF.cmdAbt.Top + sF.cmdAbt.Height * 2), 0, 0, BoundsSpecified.Location)
                Case "optionstammF"
                    Dim sF As optionstammF = optionstammF
                    Me.SetBounds(sF.Left + CInt(sF.cmdXX.Left), sF.Top + CInt(sF.cmdXX.Top), 0, 0, BoundsSpecified.Location)
            End Select
        End If
        frmFound.Text = ELS_5.LG(586)
        cmdOk.Text = ELS_5.LG(9)
        cmdEsc.Text = ELS_5.LG(10)
        Search_Feld3()
    End Sub

    ''' <summary>
    ''' Reads the list again when the person type changed since the last time, then selects the
    ''' entry that equals the text handed in through Tag.
    ''' </summary>
    Private Sub abteilungF_Shown(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Shown
        Dim i As Integer
        If ELS_5.stamm.StammTyp.Value <> LastStammTyp Then Search_Feld3()
        For i = 0 To lstFound.ListCount - 1
            If lstFound.List(i) = CStr(Me.Tag) Then
                lstFound.ListIndex = i
                Exit For
            End If
        Next i
        ELS5_FCT.xSetFocus(lstFound, False)
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub abteilungF_FormClosing(ByVal Sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            UnloadTimer.Interval = 40
            UnloadTimer.Enabled = True
        End If
    End Sub

    Private Sub abteilungF_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ELS_5.abteilungF_loaded = False
    End Sub

    Private Sub lstFound_DblClick() Handles lstFound.DblClick
        cmdOk_Click(cmdOk, New EventArgs())
    End Sub

    Private Sub UnloadTimer_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Me.Unload()
    End Sub

End Class
