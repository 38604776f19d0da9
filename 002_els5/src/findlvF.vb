' Implements a find dialog for a ctrl_lv list. The caller hands over the list with Set_ListView
' and positions the dialog with Set_ParentData, and each search button press then runs cmdSearchX.
' The search text is split on "*" into up to eight fragments, which must appear in order within a
' row's joined column text. The search starts after the selected row, wraps round, and selects and
' clicks the first hit. Static locals and the form's Tag decide whether a press starts a new
' search or continues the previous one, and CancelClosing blocks closing while a search runs.
Option Explicit On

Imports cyvilor
Imports els5.CONSTS
Imports els5.ELS5_FCT
Imports els5.TVLV_FCT

Friend Class findlvF
    Inherits System.Windows.Forms.Form
    Private lvX As ctrl_lv

    Private lvCaption As String
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private CancelClosing As Boolean
    Private FormLoaded As Boolean

    Public Sub Unload()
        ' Records that code, not the user, asked for the close before closing.
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Public Sub Set_ListView(ByVal lv1 As ctrl_lv)
        lvX = lv1
    End Sub

    Public Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
        lvCaption = xxCaption
        ' Subtracting cbFind.Left lines the combo box up at xLeft rather than the form edge; only
        ' X and Y change, so the size is kept.
        SetBounds(xLeft - cbFind.Left, xTop, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
        Call ValidateVisible(Me)
    End Sub

    Public Sub cmdSearchX()
        ' Local Variables
        Dim Item1Txt As String
        Dim FoundAtPos As Integer
        Dim CurrItem As Integer
        Dim StartItem As Integer
        Dim ItemCount As Integer
        Dim FindWhat As String
        Dim ColNr As Integer
        ' These statics survive between calls: findstr holds the fragments in slots 1 to 8,
        ' FindstrUBound their count, ItemStartFind the row position where the current round began,
        ' and ItemFirstFind and ItemLastFind the round's first and latest hits, with -1 meaning
        ' none.
        Static findstr(8) As String
        Static LastFind As String
        Static ItemLastFind As Integer
        Static ItemFirstFind As Integer
        Static ItemStartFind As Integer
        Static FindstrUBound As Integer
        ' Go
        FindWhat = cbFind.Text
        If FindWhat = "" Then
            If Me.Visible Then
                Call BeepZ()
                cbFind.Focus()
            End If
            Exit Sub
        End If
        With lvX
            ' A changed search text, or a round start beyond a list that has shrunk, forces a
            ' fresh search.
            If FindWhat <> LastFind Or (ItemStartFind > .ListItems.Count) Then Me.Tag = "insert"
            LastFind = FindWhat
            ' StartItem is a 1-based position and the loop adds 1 before testing, so with the
            ' selected row at index 4 the search begins at index 5. With no selection it starts at
            ' Count, which wraps to row 1; zero means an empty list.
            If Not .SelectedItem Is Nothing Then
                StartItem = .SelectedItem.Index + 1
            Else
                StartItem = .Count
            End If
            If StartItem = 0 Then Exit Sub
            If CStr(Me.Tag) = "insert" Then
                ' Appending "*" closes the last fragment, so "ab*cd" becomes "ab*cd*", giving "ab"
                ' and "cd"; empty pieces from "**" are skipped, and parsing stops at eight.
                Item1Txt = FindWhat & "*"
                FindstrUBound = 0
                ItemCount = 1
                Do
                    FoundAtPos = InStr(ItemCount, Item1Txt, "*", CompareMethod.Text)
                    If FoundAtPos = 0 Then Exit Do
                    If (FoundAtPos - ItemCount) > 0 Then
                        FindWhat = Mid(Item1Txt, ItemCount, FoundAtPos - ItemCount)
                        FindstrUBound = FindstrUBound + 1
                        findstr(FindstrUBound) = FindWhat
                        If FindstrUBound = 8 Then Exit Do
                    End If
                    ItemCount = FoundAtPos + 1
                Loop
                ' Text made only of stars leaves one empty fragment, which InStr finds at its
                ' start position, so every row matches.
                If FindstrUBound = 0 Then
                    FindstrUBound = 1
                    findstr(1) = ""
                End If
                ' add
                With cbFind
                    ' Adds the text to the front of the combo history only when it is not already
                    ' listed.
                    ItemCount = 0
                    Do While ItemCount <= (.ListCount - 1)
                        If .List(ItemCount) = LastFind Then Exit Do
                        ItemCount = ItemCount + 1
                    Loop
                    If (.ListCount = 0) Or (ItemCount = .ListCount) Then
                        .AddItem(LastFind, 0)
                    End If
                End With
                .UnSelectAll()
                ItemFirstFind = -1
                ItemLastFind = -1
                ItemStartFind = StartItem
                ' Later presses with the same text match neither branch, so they continue the
                ' current round.
                Me.Tag = "Key_nothing"
            ElseIf CStr(Me.Tag) = "update" Then
                ' StartItem differs from the last hit only when the selection has moved since; a
                ' new round then starts from there.
                If StartItem <> ItemLastFind Then
                    .UnSelectAll()
                    ItemFirstFind = -1
                    ItemLastFind = -1
                    ItemStartFind = StartItem
                End If
            End If
            Do
                StartItem = StartItem + 1
                If StartItem > .Items.Count Then StartItem = 1
                ' Builds one lowercase string from all columns joined by spaces.
                For ColNr = 1 To .ColumnHeaders.Count
                    If (ColNr = 1) Then
                        Item1Txt = LCase(.ListItems(StartItem - 1).Text)
                    Else
                        Item1Txt = Item1Txt & " " & LCase(.ListItems.Item(StartItem - 1).SubItems.Item(ColNr - 1).Text)
                    End If
                Next
                ItemCount = 1
                CurrItem = 1
                ' Each fragment is searched from one past where the previous one was found, so the
                ' fragments must appear in that order. Because the next search does not start past
                ' the previous fragment's end, "ab*b" matches "ab". FoundAtPos stays positive only
                ' when every fragment is found.
                Do
                    FoundAtPos = InStr(ItemCount, Item1Txt, findstr(CurrItem), CompareMethod.Text)
                    If FoundAtPos <= 0 Then Exit Do
                    If FindstrUBound <= 1 Then Exit Do
                    If CurrItem >= FindstrUBound Then Exit Do
                    CurrItem = CurrItem + 1
                    ItemCount = FoundAtPos + 1
                Loop
                If FoundAtPos > 0 Then
                    ' Reaching the round's first hit again means every match has been shown, so
                    ' the search ends with the not-found message.
                    If StartItem = ItemFirstFind Then Exit Do
                    .ListItems(StartItem - 1).EnsureVisible()
                    .ListItems(StartItem - 1).Selected = True
                    .ListItems(StartItem - 1).Focused = True
                    .DoClick(True)
                    If ItemFirstFind = -1 Then ItemFirstFind = StartItem
                    ItemLastFind = StartItem
                    Exit Sub
                End If
            Loop Until StartItem = ItemStartFind
            Dim DisableBackColorAutoSet As Boolean
            ' DisableBackColorAutoSet is set around the message box only when it was clear, and is
            ' then cleared, so a setting already on is kept.
            If .DisableBackColorAutoSet = False Then
                .DisableBackColorAutoSet = True
                DisableBackColorAutoSet = True
            End If
            Call MsgBox1(LG(936) & "...", MsgBoxStyle.Information, lvCaption)
            If DisableBackColorAutoSet Then
                .DisableBackColorAutoSet = False
            End If
        End With
        ' Clearing LastFind makes the next press start a fresh search.
        LastFind = ""
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim OldMousePointer As Integer

        ' While CancelClosing is set, FormClosing refuses to close the form until the search
        ' returns. DoEvents lets the disabled buttons and the pointer change show before the
        ' search runs.
        CancelClosing = True
        cmdSearch.Enabled = False
        cmdEsc.Enabled = False
        OldMousePointer = ScreenMousePointer
        ScreenMousePointer = 13
        System.Windows.Forms.Application.DoEvents()
        Call cmdSearchX()
        ' Selecting the whole text lets the next typing replace it.
        cbFind.SelectionStart = 0
        cbFind.SelectionLength = Len(cbFind.Text)
        ScreenMousePointer = OldMousePointer
        cmdEsc.Enabled = True
        cmdSearch.Enabled = True
        CancelClosing = False
    End Sub

    Private Sub findlvF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Dividing KeyData by &H10000 keeps only the modifier bits, so Shift is nonzero when any
        ' modifier is held; F1 opens help only without modifiers.
        Dim Shift As Short = e.KeyData \ &H10000
        Dim Control As Boolean = ((e.KeyData And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control)
        Dim Alt As Boolean = ((e.KeyData And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt)
        If Shift Or Control Or Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(0)
        End Select
    End Sub

    Private Sub findlvF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        xSetFocus(cbFind, False)
        ' Resets the mode from ulLoading, set in Load, to ulUser.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub findlvF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' FormLoaded stops the captions being set twice; Disposed clears it again.
        If FormLoaded Then Exit Sub
        Me.FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        Me.Text = LG(583)
        Me.lblFind.Text = LG(937)
        Me.cmdSearch.Text = LG(934)
        Me.cmdEsc.Text = LG(10)
    End Sub

    Private Sub findlvF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If CancelClosing Then e.Cancel = True
    End Sub

    Private Sub findlvF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
End Class
