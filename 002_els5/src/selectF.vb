' Lets the user pick one item from a list view and returns that item's Name through the form's
' Tag, or "cancel" when the dialog is dismissed any other way. The UnloadMode field records why
' the form is closing: Load sets it to loading, Shown resets it to user, the OK and Esc handlers
' set it before setting DialogResult, and FormClosing treats a close still in user mode as a
' cancel. The size taken on first load is restored on every close. A shared loaded flag, cleared
' on dispose, makes later loads only re-center the form.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Friend Class selectF
    Inherits System.Windows.Forms.Form

    Private f1 As findlvF
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' Width and height captured on the first load only, so each close can undo any resizing the
    ''' user did.
    ''' </summary>
    Private fWidth, fHeight As Integer

    ''' <summary>
    ''' UnloadMode is set to ulUnload before Close, so FormClosing does not overwrite Tag with
    ''' "cancel".
    ''' </summary>
    Public Sub Unload()
        lstSort.Items.Clear()
        lvSelect.Clear(True)
        ELS5_FCT.UnloadNewFindLvF(f1)
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    '===================================================================================
    ' HelpContextID
    '
    '===================================================================================
    Dim FormHelpContextID As Integer

    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click

        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Takes only the first selected item; with no selection it shows a message built from the
    ''' first column header's text and leaves the dialog open.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim Index As Integer
        Dim ItemFound As Boolean
        For Index = 0 To lvSelect.ListItems.Count - 1
            If lvSelect.ListItems(Index).Selected Then
                Me.Tag = lvSelect.ListItems(Index).Name
                ItemFound = True
                Exit For
            End If
        Next

        If Not ItemFound Then
            ELS5_FCT.MsgBox1(USINGX.using1S(LG(77), lvSelect.ColumnHeaders(0).Text), MsgBoxStyle.Information, "")
            lvSelect.Focus()
            Exit Sub
        End If

        ' UnloadMode is set before DialogResult, because setting DialogResult closes the modal
        ' form and FormClosing must see ulOk to keep the chosen Name in Tag.
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub


    Private Sub selectF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown

        ' Despite its name, KeyUp is True when Shift, Ctrl or Alt is held, so Shift+F1 or Ctrl+F1
        ' show no help.
        Dim KeyUp As Boolean = ((e.Shift) Or (e.Control) Or (e.Alt))
        ' Only F1 without any SHIFT state is a valid KeyCode
        '---------------------------------------------------
        If KeyUp Then Exit Sub

        Select Case e.KeyCode

            Case Keys.F1
                Call els5F.ShowHelpContextID(Me.HelpContextID)

        End Select

    End Sub


    Private Sub selectF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        lvSelect.FitColumnWidth0(0, lvSelect.ColumnHeaders(0).Width)
        Me.SetTopLevel(True)
        Me.Refresh()

        ' Tag is cleared on each show so a result from an earlier use of the dialog is not
        ' returned.
        Me.Tag = ""
        With Me.lvSelect
            If .ListItems.Count > 0 Then
                ' Checking for a Preselection
                '----------------------------
                Dim Index As Integer
                Dim PresetFound As Boolean
                ' An existing selection is scrolled to the center; otherwise the first visible
                ' item is selected so OK has something to return.
                For Index = 0 To .ListItems.Count - 1
                    If .ListItems(Index).Selected Then
                        Call TVLV_FCT.CenterListItemIndex(Me.lvSelect, Index, True)
                        PresetFound = True
                        Exit For
                    End If
                Next
                If Not PresetFound Then
                    .GetFirstVisible.Selected = True
                End If
            End If
            .Focus()
        End With

        ' From here on, any close not started by OK, Esc or Unload counts as a user cancel.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    Private Sub selectF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centers the Form
        '-----------------
        If selectF_loaded Then
            If Me.Parent Is Nothing Then
                Call ELS5_FCT.CenterForm(Me, Form.ActiveForm)
            Else
                Me.CenterToParent()
            End If
            Exit Sub
        End If
        selectF_loaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        ' Saves the original sizes
        '-------------------------
        fWidth = Me.Width
        fHeight = Me.Height
        lvSelect.SmallIcons = imgTreeIcons
        Call ELS5_FCT.CenterForm(Me, Form.ActiveForm)

        cmdOK.Text = LG(9)
        cmdEsc.Text = LG(10)
        HelpContextID = 0
    End Sub

    Private Sub selectF_FormClosing(ByVal Sender As Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
    Handles MyBase.FormClosing

        ' A close still in ulUser mode, such as the title bar's close button, is treated like Esc.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        End If

        ' Restores the original sizes
        '----------------------------
        If Not Me.Width = fWidth Then
            ' Resizes the Form to the original Sizes
            '---------------------------------------
            Me.Width = fWidth
        End If

        If Not Me.Height = fHeight Then
            ' Resizes the Form to the original Sizes
            '---------------------------------------
            Me.Height = fHeight
        End If

        ' Sort key and row selection are reset so the next use of the dialog starts unsorted with
        ' full-row selection.
        With lvSelect
            .SortKey = -1
            .FullRowSelect = True
        End With
        HelpContextID = 0
    End Sub

    Private Sub selectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        selectF_loaded = False
    End Sub

    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick

        ' A double click behaves exactly like pressing OK, including the no-selection message.
        cmdOk_Click(Me.cmdOK, New System.EventArgs)
    End Sub

    Private Sub lvSelect_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) _
      Handles lvSelect.xStartFind

        Call TVLV_FCT.Find_lv(Me, f1, lvSelect, FindNext)
        ' The ByRef flag reports back to the list view that the find form is now loaded.
        findlvF_loaded = True
    End Sub

End Class
