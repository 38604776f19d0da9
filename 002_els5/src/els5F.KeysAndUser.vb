' Handles keyboard, tree selection and activation events for the form, and edits the current
' operator's user record. F1 opens help in every case, but Insert, Delete and Escape do nothing
' extra while lv2's Tag is "Key_nothing". Insert and Delete run the enabled edit-menu actions.
' Activating the form lets the three views set their back colors automatically, and deactivating
' it stops that.
Imports cyvilor
Partial Class els5F
    Inherits System.Windows.Forms.Form

    Private Sub Select_RootItem(ByVal NodeKey As String)

        ' An unknown key only beeps, leaving the selection unchanged.
        Dim nx As TreeNode = tv1.FindNode(NodeKey)
        If nx Is Nothing Then
            BeepZ()
            Exit Sub
        End If

        tv1.NodeSelect(nx)
        ' GetNodeCount(False) counts direct children only, so nodes with children are expanded and
        ' leaves collapsed.
        If nx.GetNodeCount(False) > 0 Then
            NodeExpand(nx)
        Else
            NodeUnExpand(nx)
        End If
        nx.EnsureVisible()
        tv1X_Click(False, False)

    End Sub
    Private Sub cbVonBis_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbVonBis.SelectedIndexChanged
        ' A nonzero MousePointer means a run is still in progress, so a re-entrant call is skipped
        ' until it is reset to 0 below.
        If MousePointer Then Exit Sub

        MousePointer = 11

        If cbVonBis.ListIndex = -1 Then
            BeepZ()
        Else
            ' The combo's Tag holds the stamm type as text; both list views are reloaded for it,
            ' then new-entry edit mode starts.
            Dim StammTyp As Integer = valI(CStr(cbVonBis.Tag), False)
            Get_Stamms_lv12(lv1, lv2, StammTyp, False)
            DoEditModeNew()
        End If

        MousePointer = 0

    End Sub
    Private Sub els5F_KeyDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' With any modifier held, even F1 is ignored.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode
            Case Keys.F1
                ShowHelpContextID(HelpContextID)
        End Select

        If CStr(lv2.Tag) = "Key_nothing" Then Exit Sub

        Select Case e.KeyCode
            Case Keys.Insert
                If mEdit_EditMode_New.Enabled Then
                    Call mEdit_EditMode_New_Click(mEdit_EditMode_New, New System.EventArgs())
                Else
                    BeepZ()
                End If
            Case Keys.Delete
                If mEdit_EditMode_Delete.Enabled Then
                    ' The focused list view is clicked first, so the delete acts on its current
                    ' selection.
                    If lv1.Focused Then
                        lv1.DoClick(False)
                    ElseIf lv2.Focused Then
                        lv2.DoClick(False)
                    End If
                    Call mEdit_EditMode_Delete_Click(mEdit_EditMode_Delete, New System.EventArgs())
                Else
                    BeepZ()
                End If
        End Select

    End Sub
    Private Sub els5F_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Select Case Asc(e.KeyChar)
            ' 27 is the Escape character; it is marked handled even when "Key_nothing" suppresses
            ' the logo.
            Case 27
                Select Case CStr(lv2.Tag)
                    Case "Key_nothing"
                    Case Else
                        Show_Els5Logo()
                End Select
                e.Handled = True
        End Select
    End Sub
    <DebuggerStepThrough()> Private Sub els5F_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        tv1.DisableBackColorAutoSet = False
        lv1.DisableBackColorAutoSet = False
        lv2.DisableBackColorAutoSet = False
    End Sub

    <DebuggerStepThrough()> Private Sub els5F_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        tv1.DisableBackColorAutoSet = True
        lv1.DisableBackColorAutoSet = True
        lv2.DisableBackColorAutoSet = True
    End Sub

    Private Function EditCurrentUser() As Boolean
        Dim Errno As Integer

        On Error GoTo Err_EditCurrentUser

        If userF_loaded Then userF.Unload()

        userF.Tag = "update"
        userF.PasswordChangeRequired = True ' changing pwd during login required

        Dim okay As Boolean
        ' If a Users row matches the operator name, the function returns False at once without
        ' showing the dialog.
        xxuser.UserNr = Get_Result("quadalin.Users", "UserNr",
                                   "where user_name=" & AddHk(bediener), okay)
        If okay Then
            userF.PasswordChangeRequired = False
            GoTo Exit_EditCurrentUser
        End If
        xxuser.Username.Value = "?"
        xxuser.UserDesc.Value = "?"
        xxuser.UserAccess.Value = "?"
        Dim Fret As DialogResult = userF.ShowDialog

        DoEvents(False)
        ' Errno is set only by the error handler, so any earlier error forces Abort and a False
        ' result.
        If Errno Then
            Fret = DialogResult.Abort
        End If

        userF.Unload()

        EditCurrentUser = Fret = DialogResult.OK
Exit_EditCurrentUser:
        Exit Function

Err_EditCurrentUser:
        Errno = Err.Number
        Display_ErrMsg(Err(), Name, "EditCurrentUser", "", False)
        ' Resume Next continues after the failing line, so the dialog is still unloaded.
        Resume Next
    End Function
End Class
