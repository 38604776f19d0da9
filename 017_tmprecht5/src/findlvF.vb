' A find dialog that searches the rows of a galrarel.ctrl_lv list view for the text typed in
' cbFind and selects the next matching row. The owner calls Set_ListView and Set_ParentData before
' a search can run, and each search button click runs cmdSearchX. Me.Tag carries the search state
' between clicks: "insert" restarts the search, "update" restarts it only if the selection has
' moved, and "nothing" continues it. Static locals in cmdSearchX keep the pattern pieces and the
' wrap-around positions from one click to the next.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class findlvF
    Inherits System.Windows.Forms.Form
    Dim lvX As galrarel.ctrl_lv
    Dim lvCaption As String
    Private CancelClosing As Boolean

    Sub Set_ListView(ByVal lv1 As galrarel.ctrl_lv)
        lvX = lv1
    End Sub

    Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
        lvCaption = xxCaption
        ' Moves the form left by cbFind.Left so the combo box, not the form edge, lines up with
        ' xLeft; only X and Y change, so the size is kept.
        Me.SetBounds(xLeft - cbFind.Left, xTop, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
        ValidateVisible(Me)
    End Sub

    Sub cmdSearchX()
        ' These are static so their values survive between clicks: v holds up to 8 pattern pieces,
        ' tmpAnz is how many are in use, tmpSTOP is the row where an unsuccessful lap ends, and
        ' nFoundPosLast is the first hit of the current lap.
        Static v(8) As String, lFindOld As String, tmpAnz, nFoundPosLast, nFoundPos, tmpSTOP As Integer
        Dim lvMsgBoxToo As Boolean
        Dim sFind As String
        Dim tmpNOW, i, j, k, nPos As Integer
        sFind = cbFind.Text
        If sFind = "" Then
            If Me.Visible Then
                Beep()
                cbFind.Focus()
            End If
            Exit Sub
        End If
        With lvX
        ' A changed pattern, or a stop row beyond the current row count, forces a full restart.
        If sFind <> lFindOld Or tmpSTOP > .ListItems.Count Then Me.Tag = "insert"
        lFindOld = sFind
        If Not (.SelectedItem Is Nothing) Then
            ' The loop below adds 1 before testing a row, so the search begins at the row after
            ' the current selection.
            tmpNOW = .SelectedItem.Index + 1
        Else
            tmpNOW = .Count
        End If
        If CStr(Me.Tag) = "insert" Then
            Dim tmpLook As String, tmpZ, tmpA, tmpLL As Integer
            ' Splits the pattern on "*". Empty pieces are skipped, so "ab**cd" gives v(1)="ab",
            ' v(2)="cd" and tmpAnz=2. Pieces after the eighth are ignored.
            tmpLook = lFindOld & "*"
            tmpAnz = 0
            tmpZ = 1
            Do
                tmpLL = InStr(tmpZ, tmpLook, "*", CompareMethod.Text)
                If tmpLL = 0 Then Exit Do
                If tmpLL - tmpZ > 0 Then
                    sFind = Mid(tmpLook, tmpZ, tmpLL - tmpZ)
                    tmpAnz = tmpAnz + 1
                    v(tmpAnz) = sFind
                    If tmpAnz = 8 Then Exit Do
                End If
                tmpZ = tmpLL + 1
            Loop
            If tmpAnz = 0 Then tmpAnz = 1 : v(1) = ""
            With cbFind
                For tmpA = 0 To .Items.Count - 1
                    If VB6.GetItemString(cbFind, tmpA) = lFindOld Then Exit For
                Next tmpA
                ' Adds a new pattern to the top of the history list only if it is not already
                ' there.
                If .Items.Count = 0 Or tmpA = .Items.Count Then
                    .Items.Insert(0, lFindOld)
                End If
            End With
            .UnSelectAll()
            nFoundPosLast = -1
            nFoundPos = -1
            tmpSTOP = tmpNOW
            Me.Tag = "nothing"
        ElseIf CStr(Me.Tag) = "update" Then
            If tmpNOW <> nFoundPos Then
                .UnSelectAll()
                nFoundPosLast = -1
                nFoundPos = -1
                tmpSTOP = tmpNOW
            End If
        End If
        Do
            If .ListItems.Count = 0 Then Exit Do
            tmpNOW = tmpNOW + 1
            If tmpNOW > .ListItems.Count Then tmpNOW = 1
            For j = 1 To .ColumnHeaders.Count
                If j = 1 Then
                    ' Joins the text of every column, lowercased and separated by a space, into
                    ' one string for the match test.
                    sFind = LCase(.ListItems(tmpNOW - 1).Text)
                Else
                    sFind = sFind & " " & LCase(.ListItems.Item(tmpNOW - 1).SubItems(j - 1).Text)
                End If
            Next j
            i = 1
            k = 1
            Do
                ' Each piece must be found after the start of the previous hit. For example,
                ' "ab*cd" matches "xab cd" but not "cd ab".
                nPos = InStr(i, sFind, v(k), CompareMethod.Text)
                If nPos > 0 Then
                    If tmpAnz > 1 Then
                        If k >= tmpAnz Then Exit Do
                        k = k + 1
                    Else
                        Exit Do
                    End If
                    i = nPos + 1
                Else
                    Exit Do
                End If
            Loop
            If nPos > 0 Then
                ' Reaching the first hit of this lap again means every match has been shown, so
                ' the search falls through to the end message.
                If tmpNOW = nFoundPosLast Then Exit Do
                .ListItems(tmpNOW - 1).EnsureVisible()
                .ListItems(tmpNOW - 1).Selected = True
                .ListItems(tmpNOW - 1).Focused = True
                .DoClick(True)
                If nFoundPosLast = -1 Then nFoundPosLast = tmpNOW
                nFoundPos = tmpNOW
                Exit Sub
            Else
                If tmpNOW = tmpSTOP Then Exit Do
            End If
        Loop
        ' Auto back-colour is switched off only while the message box is open, and is switched
        ' back on only if this code was the one that turned it off.
        If Not lvX.DisableBackColorAutoSet Then
            lvX.DisableBackColorAutoSet = True
            lvMsgBoxToo = True
        End If
        MsgBox1(lg(59) & "...", MsgBoxStyle.Information, lvCaption)
        If lvMsgBoxToo Then lvX.DisableBackColorAutoSet = False
        End With
        ' Clearing the remembered pattern makes the next click restart as "insert".
        lFindOld = ""
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim oldCursor As System.Windows.Forms.Cursor
        ' Closing is blocked because DoEvents lets other events, such as a close request, run
        ' while the search is busy.
        CancelClosing = True
        cmdSearch.Enabled = False
        cmdEsc.Enabled = False
        oldCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
        System.Windows.Forms.Application.DoEvents()
        Try
            cmdSearchX()
            ' Selects the whole pattern so that typing replaces it.
            cbFind.SelectionStart = 0
            cbFind.SelectionLength = Len(cbFind.Text)
        Finally
            System.Windows.Forms.Cursor.Current = oldCursor
            cmdEsc.Enabled = True
            cmdSearch.Enabled = True
            CancelClosing = False
        End Try
    End Sub

    Private Sub findlvF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        xSetFocus(cbFind)
    End Sub

    Private Sub findlvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = lg(60)
        lblFind.Text = lg(61)
        cmdSearch.Text = lg(62)
        cmdEsc.Text = lg(57)
    End Sub

    Private Sub findlvF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Rejects a close request while cmdSearch_Click has a search running.
        If CancelClosing Then eventArgs.Cancel = True
	End Sub
End Class
