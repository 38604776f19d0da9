' Shows a list-view dialog where the user picks one entry and hands the result back through the
' form's Tag: the chosen item's Name on OK, "cancel" on Esc or a user close, and an empty Tag on
' show and on Unload. UnloadMode records why the form is closing, so FormClosing can tell a
' title-bar close from OK, Esc or Unload. Load records the form width and button positions, and
' FormClosing restores them if the width changed.
Imports System.Windows.Forms
Partial Friend Class selectF
    Inherits System.Windows.Forms.Form
    Private imgList As ImageList
    ''' <summary>
    ''' FormClosing treats any close while this is still ulUser as a cancel.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private MeWidth, LvWidth As Integer
    Private OkLeft, EscLeft As Integer
    Private FormLoaded As Boolean

    Public Sub Unload()
        imgList = Nothing
        Me.Tag = ""   'um zu erkennen, ob gültige Selektion vorgenommen wurde
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        ' This is set before DialogResult because assigning DialogResult closes the modal dialog,
        ' and FormClosing reads UnloadMode.
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The first selected item in index order wins. With none selected, it beeps, names the first
    ''' column header in a message, refocuses the list and leaves the dialog open.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim p As Integer
        Dim selFound As Boolean
        For p = 0 To lvSelect.Items.Count - 1
            If lvSelect.Items(p).Selected Then
                Me.Tag = lvSelect.Items(p).Name
                selFound = True
                Exit For
            End If
        Next p
        If Not selFound Then
            Beep()
            MsgBox(using1S(lg(67), lvSelect.Columns(0).Text), MsgBoxStyle.Information)
            xSetFocus(lvSelect)
            Exit Sub
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub selectF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Refresh()
        Me.Tag = ""   'um zu erkennen, ob gültige Selektion vorgenommen wurde
        xSetFocus(lvSelect)
        With lvSelect
            If .Items.Count > 0 Then
                Dim p As Integer
                Dim selFound As Boolean
                For p = 0 To .Items.Count - 1
                    If .Items(p).Selected Then
                        .Items(p).EnsureVisible()
                        .Items(p).Focused = True
                        selFound = True
                        Exit For
                    End If
                Next p
                ' If nothing was preselected, the top visible item is selected, so OK always has a
                ' choice.
                If Not selFound Then
                    .TopItem.Selected = True
                End If
            End If
        End With
        ' This switches back from ulLoading, so from now on a title-bar close counts as a cancel.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub selectF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup runs only once per instance until Disposed clears FormLoaded.
        If FormLoaded Then
            Exit Sub
        End If
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.CenterToParent()
        imgList = imgTreeIcons
        lvSelect.SmallImageList = imgList
        CenterForm(Me, My.Forms.importF)

        MeWidth = Me.Width
        LvWidth = lvSelect.Width
        OkLeft = cmdOK.Left
        EscLeft = cmdEsc.Left

        cmdOK.Text = lg(68)
        cmdEsc.Text = lg(8)

        ' This shared flag is cleared again in Disposed.
        selectF_loaded = True
    End Sub

    Private Sub selectF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
        End If
        lvSelect.SortKey = -1
        lvSelect.FullRowSelect = False
        If MeWidth <> Me.Width Then
            Me.Width = MeWidth
            lvSelect.Width = LvWidth
            cmdOK.Left = OkLeft
            cmdEsc.Left = EscLeft
            CenterForm(Me, Nothing)
        End If
    End Sub

    Private Sub selectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
        selectF_loaded = False
    End Sub

    Private Sub lvSelect_ColumnClickX(ByRef SortOk As Boolean) Handles lvSelect.ColumnClickX
        ' Every column click is allowed to sort.
        SortOk = True
    End Sub

    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
        ' A double-click takes the same path as OK, including the no-selection message.
        cmdOk_Click(cmdOK, New System.EventArgs())
    End Sub

End Class
