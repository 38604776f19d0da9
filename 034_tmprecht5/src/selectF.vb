' A modal picker dialog: the user chooses a row in lvSelect and confirms with OK, a double-click
' or Enter, which puts the chosen item's Name into Tag and sets DialogResult to OK. Load runs its
' setup once, guarded by selectF_loaded, and records the starting size. Deactivate restores that
' size and resets sorting. Unload releases the find form f1 and disposes the form, and Disposed
' clears the flag so the next Load sets up again. Activate and Deactivate do nothing while
' findF_Active is set.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class selectF
    Inherits System.Windows.Forms.Form

    Private MeWidth As Integer
    Private MeHeight As Integer
    Private f1 As findlvF

    Private imgList As ImageList


    Private Sub ResizeForm()

        ' Returns early when the size is unchanged; otherwise it restores the size saved in Load
        ' and recenters the form.
        If MeWidth = Width And MeHeight = Height Then Exit Sub
        Width = MeWidth
        Height = MeHeight

        CenterForm(Me, Nothing)

    End Sub
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim listIndex As Integer
        Dim A As Boolean


        With lvSelect

            ' The counter runs from 1 but items are read at listIndex - 1, and only the first
            ' selected item is taken.
            For listIndex = 1 To .ListItems.Count

                If .ListItems.Item(listIndex - 1).Selected = True Then
                    Tag = .ListItems.Item(listIndex - 1).Name
                    A = True
                    Exit For
                End If

            Next
        End With

        ' With no selection, a message built from lg(58) and the first column's header is shown,
        ' focus goes back to the list and the dialog stays open.
        If Not A Then
            MsgBox1(using1S(lg(58), lvSelect.ColumnHeaders(0).Text), MsgBoxStyle.Information, "")
            xSetFocus(lvSelect)
            Exit Sub
        End If

        DialogResult = Windows.Forms.DialogResult.OK

    End Sub


    Private Sub selectF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Dim i As Integer
        Dim A As Boolean

        If findF_Active Then Exit Sub
        lvSelect.FitColumnWidth0(0, lvSelect.ColumnHeaders(0).Width)
        Refresh()

        ' Tag is reset on every activation, so any close without a successful OK leaves "cancel".
        Tag = "cancel"

        With lvSelect
            .Focus()
            If .ListItems.Count > 0 Then
                For i = 1 To .ListItems.Count
                    If .ListItems(i - 1).Selected Then
                        .ListItems(i - 1).EnsureVisible()
                        A = True
                        Exit For
                    End If
                Next
                ' With nothing selected, the first visible item is selected so that Enter or OK
                ' has a target.
                If Not A Then .GetFirstVisible.Selected = True
            End If
        End With

    End Sub

    Private Sub selectF_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
        If findF_Active Then Exit Sub

        lvSelect.SortKey = -1
        If lvSelect.FullRowSelect Then lvSelect.FullRowSelect = False

        ResizeForm()

    End Sub

    Private Sub selectF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If selectF_loaded Then Exit Sub

        imgList = imgTreeIcons
        lvSelect.SmallIcons = imgList

        CenterForm(Me, Nothing)

        ' This saved size is what ResizeForm restores on each deactivation.
        MeWidth = Width
        MeHeight = Height


        cmdOK.Text = lg(56)
        cmdEsc.Text = lg(57)

        selectF_loaded = True


    End Sub

    Public Sub Unload()
        If Not selectF_loaded Then Exit Sub

        UnloadFindLVForm(f1)

        imgList = Nothing
        MyBase.Dispose()
    End Sub

    Private Sub selectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        selectF_loaded = False

    End Sub


    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick

        cmdOk_Click(cmdOK, New System.EventArgs())
    End Sub


    Private Sub lvSelect_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvSelect.KeyPress
        Dim KeyAscii As Char = e.KeyChar

        ' Enter acts as OK, and Handled stops the key from being processed further.
        If KeyAscii = ChrW(13) Then
            e.Handled = True
            cmdOk_Click(cmdOK, New System.EventArgs())
        End If

    End Sub



    Private Sub lvSelect_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvSelect.xStartFind

        Find_lv(Me, f1, lvSelect, FindNext)
        ' The ByRef flag tells the list view that the find form is now loaded.
        findlvF_loaded = True

    End Sub

End Class
