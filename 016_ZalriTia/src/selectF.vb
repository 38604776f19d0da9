''' <summary>
''' A modal pick-list dialog. The caller fills lvSelect, and on OK the dialog returns the Name of
''' the first selected item in Tag, while Cancel leaves Tag empty. Load and Shown prepare the
''' captions and selection, and FormClosing restores the size and list settings so the same instance
''' can be shown again.
''' </summary>
Friend Class selectF

  Private fWidth As Integer
  Private fHeight As Integer

  Public Sub Unload()
    lstSort.Items.Clear()
    ' Clears the list and its columns before closing, so the next caller starts with an empty
    ' list.
    lvSelect.Clear(True)
    Me.Close()
  End Sub

  Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
    DialogResult() = Windows.Forms.DialogResult.Cancel
  End Sub

  Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    Dim i As Integer
    Dim Found As Boolean
    With lvSelect
      For i = 0 To .ListItems.Count - 1
        If .ListItems(i).Selected = True Then
          ' Only the first selected item is taken, even if several are selected.
          Me.Tag = .ListItems(i).Name
          Found = True
          Exit For
        End If
      Next
    End With
    If Found = False Then
      ' With no selection, the LG(37) message names the first column's header, and focus returns
      ' to the list so the dialog stays open.
      Call ShowMessage(using1S(LG(37), lvSelect.ColumnHeaders(0).Text), MsgBoxStyle.Information, "")
      Call lvSelect.Focus()
    Else
      DialogResult() = System.Windows.Forms.DialogResult.OK
    End If
  End Sub

  Private Sub selectF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    Dim i As Integer
    Dim Found As Boolean
    lvSelect.FitColumnWidth0(0, lvSelect.ColumnHeaders(0).Width)
    Me.SetTopLevel(True)
    Me.Refresh()
    ' Resetting Tag here means a cancelled dialog never returns the previous pick.
    Me.Tag = ""
    With lvSelect
      .Focus()
      If .ListItems.Count = 0 Then Exit Sub
      For i = 0 To .ListItems.Count - 1
        If .ListItems(i).Selected = True Then
          .ListItems(i).EnsureVisible()
          .ListItems(i).Focused() = True
          Found = True
          Exit For
        End If
      Next
      If Not Found = True Then
        ' If nothing is preselected, the first visible item is selected.
        .GetFirstVisible().Selected = True
      End If
    End With
  End Sub

  Private Sub selectF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    fWidth = Me.Width
    fHeight = Me.Height
    lvSelect.SmallIcons() = imgTreeIcons
    ' Captions come from LG, so LoadLanguage must have succeeded before this form loads.
    cmdOK.Text() = LG(21)
    cmdEsc.Text() = LG(31)
  End Sub

  ''' <summary>
  ''' Restores the size recorded at load and resets sorting and row selection, so settings a caller
  ''' changed do not carry over to the next use.
  ''' </summary>
  Private Sub selectF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    If Not Me.Width = fWidth Then
      Me.Width() = fWidth
    End If
    If Not Me.Height = fHeight Then
      Me.Height() = fHeight
    End If
    lvSelect.SortKey = -1
    lvSelect.FullRowSelect = True
  End Sub

  Private Sub selectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
  End Sub

  Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
    ' A double-click takes the same path as OK, including the no-selection message.
    Call cmdOk_Click(Me.cmdOK, New System.EventArgs())
  End Sub

End Class
