' Extends the tree view so that its host receives higher-level events (ClickX, DblClick,
' xStartFind, xDragOver and xDragDrop) instead of raw mouse, keyboard, focus and drag events.
' Mouse clicks and keyboard selection changes are confirmed through three WinForms timers that
' tick every 10 ms, each paired with a tick-count stopwatch function (xTimer1 to xTimer3) that
' decides when the wait is over. Shared boolean fields pass state between the handlers. Code that
' sets SelectedNode itself sets tvDisableNextSelectClick first, so that AfterSelect does not start
' a delayed click. The back color switches between an edit color and a default color as focus
' comes and goes. Ctrl shortcuts copy node text to the clipboard or start a search.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports galrarel.ConstsAndFunctions
Imports System.Threading

Public Class ctrl_tv
Inherits TreeView

    Public Event ClickX()

    Public Event DblClick()

    ''' <summary>
    ''' The host sets findlvF_loaded by reference to report whether its search started. Find_tv
    ''' stores that answer, and F3 passes it back as FindNext.
    ''' </summary>
    Public Event xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean)

    ''' <summary>
    ''' The host can change Effect and can set DoHighLight to False to refuse the hovered node.
    ''' Refusing it restores the selection that was saved when the drag entered.
    ''' </summary>
    Public Event xDragOver(ByVal xNode As TreeNode, ByVal xData As DataObject, ByRef Effect As DragDropEffects, ByRef DoHighLight As Boolean)

    Public Event xDragDrop(ByVal xNode As TreeNode, ByVal xData As DataObject, ByRef Effect As DragDropEffects)

    ''' <summary>
    ''' Resets the expanding flag so that tv_ClickX raises ClickX again in case an expansion began
    ''' but AfterExpand never arrived.
    ''' </summary>
    Public Sub ClearExpand()
        tvExpanding = False
    End Sub

    Private Sub tv_BeforeExpand( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.TreeViewCancelEventArgs _
       ) Handles Me.BeforeExpand
        'if user is expanding...
        tvExpanding = True
    End Sub

    Private Sub tv_AfterExpand( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.TreeViewEventArgs _
       ) Handles Me.AfterExpand
        'Finished expanding.
        tvExpanding = False
    End Sub

    Private Sub tv_BeforeCollapse( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.TreeViewCancelEventArgs _
       ) Handles Me.BeforeCollapse
        'if user is collapsing...
        tvCollapsing = True
    End Sub

    Private Sub tv_AfterCollapse( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.TreeViewEventArgs _
       ) Handles Me.AfterCollapse
        'Finished collapsing.
        tvCollapsing = False
    End Sub

    Private Sub tv_DoubleClick( _
           ByVal sender As Object, _
           ByVal e As System.EventArgs _
       ) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    Private Sub tv_KeyPress( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.KeyPressEventArgs _
       ) Handles Me.KeyPress

        ' Character codes 0 to 31 are control characters. All of them are consumed except 13
        ' (Enter).
        Select Case Asc(e.KeyChar)
            ' Ctrl+letter combinations produce these codes. Consuming them stops the base tree
            ' view from acting on them while KeyDown handles the shortcuts.
            Case 0 To 12
                e.Handled = True
            Case 13
                'return
                On Error Resume Next
                ' Enter toggles the expansion of a parent node. On a leaf it acts like a click
                ' followed by a double click. Errors in this block, for example when nothing is
                ' selected, are not raised to the caller.
                If Me.SelectedNode.IsExpanded Then
                    Me.SelectedNode.Collapse(False)
                ElseIf Me.SelectedNode.Nodes.Count > 0 Then
                    Me.SelectedNode.Expand()
                Else
                    tv_ClickX()
                    RaiseEvent DblClick()
                End If
                On Error GoTo 0
                e.Handled = True
            Case 14 To 31
                e.Handled = True
        End Select
    End Sub

    Private Sub tv_MouseUp( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.MouseEventArgs _
       ) Handles Me.MouseUp
        ' Clearing these flags ends the press-and-drag state that AfterSelect and the Timer2 tick
        ' inspect.
        tvMouseDown = False
        tvMouseMoved = False
    End Sub

    Public Sub NodeSelect(ByVal xNode As TreeNode)
        If xNode Is Nothing Then Exit Sub
        ' A node that is already selected causes no AfterSelect, so setting the flag here would
        ' suppress the next real selection instead.
        If xNode.IsSelected Then Exit Sub
        ' AfterSelect checks tvMouseClicked before tvDisableNextSelectClick. Clearing it makes
        ' sure the disable flag is the one that gets consumed.
        tvMouseClicked = False
        tvDisableNextSelectClick = True
        Me.SelectedNode = xNode
    End Sub

    Public Sub NodeUnSelect(ByVal xNode As TreeNode)
        If xNode Is Nothing Then Exit Sub
        If xNode.IsSelected = False Then Exit Sub
        Me.SelectedNode = Nothing
    End Sub

    ''' <summary>
    ''' Callers set this just before assigning SelectedNode themselves, so the resulting AfterSelect
    ''' raises no ClickX.
    ''' </summary>
    Public Sub DisableNextSelectClick()
        tvDisableNextSelectClick = True
    End Sub

    ''' <summary>
    ''' Common end point of every click path. It drops the drag state and marks the pending keyboard
    ''' click as done, so Timer2 and LostFocus do not fire it again.
    ''' </summary>
    Private Sub tv_ClickX()
        If Not tvHighLightNode Is Nothing Then tvHighLightNode = Nothing
        If Not tvSelectedDragNode Is Nothing Then tvSelectedDragNode = Nothing
        tvClickDone = True
        ' ClickX is raised only while the control has focus and is not in the middle of expanding
        ' or collapsing, so clicking an expand glyph does not count as a click.
        If tvHasFocus = False Then Exit Sub
        If tvCollapsing Or tvExpanding Then Exit Sub
        RaiseEvent ClickX()
        ' A plain right-button press recorded in MouseDown also opens the popup menu at the screen
        ' cursor position. The flag is cleared first so that the menu opens only once per press.
        If tvRightButton = False Then Exit Sub
        If tvPopupMenu Is Nothing Then Exit Sub
        Dim Apos As POINTAPI
        GetCursorPos(Apos)
        tvRightButton = False
        tvPopupMenu.Show(Apos.X, Apos.Y)
    End Sub

    Private Sub tv_MouseClick( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.MouseEventArgs _
       ) Handles Me.MouseClick
        ' Marks a mouse click and gives AfterSelect 40 ms to consume it. If AfterSelect runs first
        ' it raises ClickX at once. Otherwise, for example on a node that is already selected,
        ' Timer1 raises it when the 40 ms have passed.
        tvMouseClicked = True
        xTimer1(40, 1)
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Handles a right click released over the same node it was pressed on. If that node is already
    ''' selected, it is clicked at once so the popup opens. If not, it is selected, and the
    ''' selection path then raises the click.
    ''' </summary>
    Private Sub tv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim xNode As TreeNode
        If tvMouseDown = False Then Exit Sub
        If tvRightButton = False Then Exit Sub
        xNode = GetNodeAt(tvMouseX, tvMouseY)
        If xNode Is Nothing Then Exit Sub
        If tvClickedNode Is Nothing Then Exit Sub
        ' Nodes are compared by Name, so two different nodes that share an empty or equal Name
        ' count as the same node here.
        If xNode.Name <> tvClickedNode.Name Then Exit Sub
        If Me.SelectedNode Is Nothing Then Exit Sub ' wenn schon AfterSelect, dann kann das so passieren
        If xNode.Name = SelectedNode.Name Then
            tv_ClickX()
        Else
            Me.SelectedNode = xNode
        End If
    End Sub

    Private Sub tv_AfterSelect( _
           ByVal sender As Object, _
           ByVal e As System.Windows.Forms.TreeViewEventArgs _
       ) Handles Me.AfterSelect

        ' A selection that follows a mouse move ends the press state, or it pulls focus back if
        ' the control has lost it.
        If tvMouseMoved Then
            tvMouseMoved = False
            If tvMouseDown Then
                tvMouseDown = False
            ElseIf Not tvHasFocus Then
                On Error Resume Next
                Me.Focus()
                On Error GoTo 0
            End If
        End If


        ' Selections caused by a mouse click are reported at once.
        If tvMouseClicked Then
            tvMouseClicked = False
            tv_ClickX()
            Exit Sub
        End If

        ' Programmatic selections (NodeSelect, drag handling, DisableNextSelectClick) are consumed
        ' here without any click.
        If tvDisableNextSelectClick Then
            tvDisableNextSelectClick = False
            Exit Sub
        End If

        ' Keyboard selections are reported only after the selection has rested for KeybWaitValue
        ' ms. Each new AfterSelect restarts the xTimer2 stopwatch, so holding an arrow key raises
        ' one ClickX at the end instead of one per node.
        tvClickDone = False
        xTimer2(KeybWaitValue, 1)
        Timer2.Interval = 10
        Timer2.Enabled = True
    End Sub

    Private tvToolTip As String = ""
    Private tvNodeSorter As TreeViewNodeComparer
    Private BackColorDisabled As Boolean
    ''' <summary>
    ''' Back color applied while the control has no focus, and set as the initial color in New.
    ''' </summary>
    Private tvDefBackColor As Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    ''' <summary>
    ''' Back color applied while the control has focus, or when the mouse moves over it while it has
    ''' focus.
    ''' </summary>
    Private tvEditBackColor As System.Drawing.Color = System.Drawing.SystemColors.Window
    ''' <summary>
    ''' Node currently under the drag pointer. DragDrop reports it to the host, and tv_ClickX clears
    ''' it.
    ''' </summary>
    Private tvHighLightNode As TreeNode
    ''' <summary>
    ''' Neighbour node waiting to be scrolled into view by Timer3 during a drag. While it is set, no
    ''' new scroll is scheduled.
    ''' </summary>
    Private tvMakeVisibleNode As TreeNode

    Public Property DisableBackColorAutoSet() As Boolean
        Get
            Return BackColorDisabled
        End Get
        Set(ByVal Value As Boolean)
            BackColorDisabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Node under the pointer at MouseDown. tv_Click compares it with the node at release.
    ''' </summary>
    Private tvClickedNode As TreeNode
    ''' <summary>
    ''' Selection at the moment a drag entered. tv_DragLeave restores it.
    ''' </summary>
    Private tvSelectedDragNode As TreeNode
    Private tvHasFocus As Boolean
    Private tvAutoFocus As Boolean
    ''' <summary>
    ''' True only for the right button pressed with no Shift, Ctrl or Alt.
    ''' </summary>
    Private tvRightButton As Boolean
    ''' <summary>
    ''' False while a keyboard click started in AfterSelect is still pending.
    ''' </summary>
    Private tvClickDone As Boolean
    Private tvMouseDown As Boolean
    Private tvMouseMoved As Boolean
    Private tvDisableNextSelectClick As Boolean
    ''' <summary>
    ''' Guards tv_DragOver against re-entry while it raises xDragOver or changes the selection.
    ''' </summary>
    Private tvDragOverInUse As Boolean

    Private Sub tv_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        If Not BackColorDisabled Then
            ' Colors are compared as OLE values, so a named color and an unnamed color with the
            ' same components count as equal and do not cause a needless repaint.
            If Not (System.Drawing.ColorTranslator.ToOle(Me.BackColor) = System.Drawing.ColorTranslator.ToOle(tvEditBackColor)) Then
                Me.BackColor = tvEditBackColor
            End If
        End If
        tvMouseDown = False
        tvHasFocus = True
    End Sub

    Private Sub tv_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If Not BackColorDisabled Then
            If Not (System.Drawing.ColorTranslator.ToOle(Me.BackColor) = System.Drawing.ColorTranslator.ToOle(tvDefBackColor)) Then
                Me.BackColor = tvDefBackColor
            End If
        End If
        ' If a keyboard click is still waiting on Timer2 and no button is held down, it fires now.
        ' tvHasFocus is still True at this point, which tv_ClickX requires, so this call must stay
        ' before the flag is cleared.
        If Me.Timer2.Enabled Then
            If Not tvClickDone Then
                If Not tvMouseDown Then
                    tv_ClickX()
                End If
            End If
        End If
        tvMouseDown = False
        tvMouseMoved = False
        tvHasFocus = False
    End Sub


    Private tvSelectedTextX As String
    Private KeybWaitValue As Integer
    Private KeyBRepeatValue As Integer

    Private Sub tv_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim Shift As Integer
        ' Modifier bitmask: Shift 1, Ctrl 2, Alt 4. For example, Ctrl+Shift gives 3.
        If e.Shift Then Shift = 1
        If e.Control Then Shift = Shift Or 2
        If e.Alt Then Shift = Shift Or 4
        KeyCodeCheck_tv(e.KeyCode, Shift, True)
    End Sub

    Private Sub tv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim Button As Integer  ' The left, right, and middle mouse button states
        Dim Shift As Integer  ' The Shift, Control, and Alt key states
        If e.Button = Windows.Forms.MouseButtons.Left Then Button = 1
        If e.Button = Windows.Forms.MouseButtons.Right Then Button = Button Or 2
        If e.Button = Windows.Forms.MouseButtons.Middle Then Button = Button Or 4
        If My.Computer.Keyboard.ShiftKeyDown Then Shift = 1
        If My.Computer.Keyboard.CtrlKeyDown Then Shift = Shift Or 2
        If My.Computer.Keyboard.AltKeyDown Then Shift = Shift Or 4

        ' The selected text is stored in tvSelectedTextX whenever a button is pressed and a node
        ' is selected.
        If Not (Me.SelectedNode Is Nothing) Then tvSelectedTextX = Me.SelectedNode.Text
        ' Only a right-button press with no modifier keys sets tvRightButton. For example,
        ' Shift+right gives Button 2 and Shift 1, which leaves it False.
        tvRightButton = (Button = 2) And (Shift = 0)
        tvMouseDown = True
        tvMouseMoved = False
        tvMouseX = e.X
        tvMouseY = e.Y
        tvClickedNode = GetNodeAt(tvMouseX, tvMouseY)
        ' Focus is taken on a right press because tv_ClickX, which opens the popup, does nothing
        ' without focus.
        If tvRightButton Then
            If Not tvHasFocus Then
                On Error Resume Next
                Me.Focus()
                On Error GoTo 0
            End If
        End If
    End Sub

    Private tvMouseX As Integer
    Private tvMouseY As Integer
    Private Sub tv_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        tvMouseX = e.X
        tvMouseY = e.Y
        tvMouseMoved = True
        ' Moving the mouse over the control restores the edit color while it has focus. Without
        ' focus, the control takes focus only when AutoFocus is set, and GotFocus then sets the
        ' color.
        If Not (System.Drawing.ColorTranslator.ToOle(Me.BackColor) = System.Drawing.ColorTranslator.ToOle(tvEditBackColor)) Then
            If tvHasFocus Then
                Me.BackColor = tvEditBackColor
            ElseIf tvAutoFocus Then
                On Error Resume Next
                Me.Focus()
                On Error GoTo 0
            End If
        End If
    End Sub

    Private tvPopupMenu As System.Windows.Forms.ContextMenuStrip

    Public Property PopupMenu() As System.Windows.Forms.ContextMenuStrip
        Get
            Return tvPopupMenu
        End Get
        Set(ByVal vNew As System.Windows.Forms.ContextMenuStrip)
            tvPopupMenu = vNew
        End Set
    End Property

    ''' <summary>
    ''' Stopwatch: mode 1 stores the start tick and the duration. Mode 2 returns True once the
    ''' duration has passed, or when the tick count is below the start value. For example, a start
    ''' at 1000 with msec 40 gives False at 1030 and True at 1040. The Static locals belong to each
    ''' control instance and hold one measurement at a time.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTime As Integer
        Static StopTime As Integer
        Select Case mode
            Case 1
                StartTime = GetTickCount
                StopTime = msec
            Case 2
                Dim Endtime As Integer
                Endtime = GetTickCount
                If StartTime > Endtime Or Endtime - StartTime >= StopTime Then
                    ' Zeroing the duration keeps every later mode-2 call True until mode 1 starts
                    ' a new measurement.
                    StopTime = 0
                    PauseTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Stopwatch for the mouse-click wait polled by Timer1. It works the same way as PauseTimer.
    ''' </summary>
    Private Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTime As Integer
        Static StopTime As Integer
        Select Case mode
            Case 1
                StartTime = GetTickCount
                StopTime = msec
            Case 2
                Dim Endtime As Integer
                Endtime = GetTickCount
                If StartTime > Endtime Or Endtime - StartTime >= StopTime Then
                    StopTime = 0
                    xTimer1 = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Stopwatch for the keyboard-selection wait polled by Timer2. Calling it again in mode 1
    ''' restarts the wait.
    ''' </summary>
    Private Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTime As Integer
        Static StopTime As Integer
        Select Case mode
            Case 1
                StartTime = GetTickCount
                StopTime = msec
            Case 2
                Dim Endtime As Integer
                Endtime = GetTickCount
                If StartTime > Endtime Or Endtime - StartTime >= StopTime Then
                    StopTime = 0
                    xTimer2 = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Stopwatch for the auto-scroll delay polled by Timer3.
    ''' </summary>
    Private Function xTimer3(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTime As Integer
        Static StopTime As Integer
        Select Case mode
            Case 1
                StartTime = GetTickCount
                StopTime = msec
            Case 2
                Dim Endtime As Integer
                Endtime = GetTickCount
                If StartTime > Endtime Or Endtime - StartTime >= StopTime Then
                    StopTime = 0
                    xTimer3 = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' A drop is reported only if DragOver left a hovered node. e.Effect is passed by reference, so
    ''' the host can change it. Afterwards the selection saved at DragEnter is restored, and any
    ''' error leads straight to the exit.
    ''' </summary>
    Private Sub tv_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        On Error GoTo SubErr1
        If tvHighLightNode Is Nothing Then Exit Sub
        RaiseEvent xDragDrop(tvHighLightNode, CType(e.Data, DataObject), e.Effect)
        tvHighLightNode = Nothing
        tv_DragLeave(Me, New System.EventArgs)
SubExit:
        Exit Sub
SubErr1:
        Resume SubExit
    End Sub

    Private Sub tv_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        On Error Resume Next
        tvSelectedDragNode = Me.SelectedNode
    End Sub

    ''' <summary>
    ''' Restoring the saved selection sets tvDisableNextSelectClick so that no ClickX is raised.
    ''' This also releases the DragOver re-entry guard, because DragDrop and DragOver call this
    ''' method directly.
    ''' </summary>
    Private Sub tv_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
        On Error Resume Next
        If Not tvSelectedDragNode Is Nothing Then
            If Not Me.SelectedNode.Equals(tvSelectedDragNode) Then
                tvDisableNextSelectClick = True
                Me.SelectedNode = tvSelectedDragNode
            End If
        End If
        tvDragOverInUse = False
    End Sub


    Private Sub tv_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Me.GiveFeedback
    End Sub

    Private Sub tv_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        If tvDragOverInUse Then Exit Sub
        tvDragOverInUse = True
        Dim Parent As Control
        Dim xPosX As Integer
        Dim xPosY As Integer
        Parent = Me.Parent
        xPosX = Me.Location.X
        xPosY = Me.Location.Y
        ' e.X and e.Y arrive in screen coordinates, so the offsets of the control and of each
        ' parent are added up. For a form, the offset of its client area from its outer edge is
        ' added as well. For example, a control at (10,20) on a form at (100,50) whose client area
        ' starts 8 pixels right of its outer edge gives xPosX = 10 + 100 + 8 = 118.
        While Not Parent Is Nothing
            xPosX += Parent.Left
            xPosY += Parent.Top
            If TypeOf Parent Is Form Then
                xPosX += CType(Parent, Form).PointToScreen(Point.Empty).X - CType(Parent, Form).Left
                xPosY += CType(Parent, Form).PointToScreen(Point.Empty).Y - CType(Parent, Form).Top
            End If
            Parent = Parent.Parent
        End While

        ' The hovered node becomes the selection as it moves, with the click suppressed, so the
        ' user can see the drop target.
        tvHighLightNode = Me.GetNodeAt(e.X - xPosX, e.Y - xPosY)
        If Not tvHighLightNode Is Nothing Then
            If Me.SelectedNode Is Nothing OrElse Not Me.SelectedNode.Equals(tvHighLightNode) Then
                tvDisableNextSelectClick = True
                Me.SelectedNode = tvHighLightNode
            End If
            Dim Dohighlight As Boolean
            Dohighlight = True
            RaiseEvent xDragOver(tvHighLightNode, CType(e.Data, DataObject), e.Effect, Dohighlight)
            ' When the host accepts the node, the hidden neighbour above it (or else the node
            ' below it) is scheduled to be scrolled into view after 130 ms. This lets the tree
            ' scroll while the pointer rests near an edge.
            If Dohighlight Then
                If tvMakeVisibleNode Is Nothing Then
                    tvMakeVisibleNode = GetPreviousNode(tvHighLightNode)
                    If Not tvMakeVisibleNode Is Nothing Then
                        If tvMakeVisibleNode.IsVisible Then
                            tvMakeVisibleNode = Nothing
                        End If
                    End If
                    If tvMakeVisibleNode Is Nothing Then
                        tvMakeVisibleNode = GetNextNode(tvHighLightNode)
                    End If
                    If Not tvMakeVisibleNode Is Nothing Then
                        xTimer3(130, 1)
                        Timer3.Interval = 10
                        Timer3.Enabled = True
                    End If
                End If
            Else
                If Not tvHighLightNode Is Nothing Then
                    tv_DragLeave(Me, New System.EventArgs)
                    tvHighLightNode = Nothing
                End If
            End If
        Else
            ' With no node under the pointer, the selection saved at DragEnter is put back.
            If Not tvSelectedDragNode Is Nothing Then
                tv_DragLeave(Me, New System.EventArgs)
                tvHighLightNode = Nothing
            End If
        End If
        tvDragOverInUse = False
    End Sub

    ''' <summary>
    ''' Returns the node displayed directly above xNode. For a first child this is its parent.
    ''' Otherwise it is the previous sibling, or that sibling's last child when the sibling is
    ''' expanded. It goes down one level only, and it returns Nothing for the first root node.
    ''' </summary>
    Private Function GetPreviousNode(ByVal xNode As TreeNode) As TreeNode
        If xNode.PrevNode Is Nothing Then
            If xNode.Parent Is Nothing Then
                GetPreviousNode = Nothing
            Else
                GetPreviousNode = xNode.Parent
            End If
        ElseIf Not xNode.PrevNode.IsExpanded Then
            GetPreviousNode = xNode.PrevNode
        ElseIf Not xNode.PrevNode.LastNode Is Nothing Then
            GetPreviousNode = xNode.PrevNode.LastNode
        Else
            GetPreviousNode = xNode.PrevNode
        End If
    End Function

    ''' <summary>
    ''' Returns the node displayed below xNode. This is its first child when expanded, else its next
    ''' sibling, else its parent's next sibling. It climbs one level only, and it returns Nothing at
    ''' the end of the list.
    ''' </summary>
    Private Function GetNextNode(ByVal xNode As TreeNode) As TreeNode
        If xNode.IsExpanded AndAlso Not xNode.FirstNode Is Nothing Then
            GetNextNode = xNode.FirstNode
        ElseIf xNode.NextNode Is Nothing Then
            If xNode.Parent Is Nothing OrElse xNode.Parent.NextNode Is Nothing Then
                GetNextNode = Nothing
            Else
                GetNextNode = xNode.Parent.NextNode
            End If
        Else
            GetNextNode = xNode.NextNode
        End If
    End Function

    Public Property SmallIcons() As ImageList
        Get
            Return Me.ImageList
        End Get
        Set(ByVal vNew As ImageList)
            Me.ImageList = vNew
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            ToolTipText = tvToolTip
        End Get
        Set(ByVal NewValue As String)
            tvToolTip = NewValue
        End Set
    End Property


    Public Property BackColorDefault() As System.Drawing.Color
        Get
            BackColorDefault = tvDefBackColor
        End Get
        Set(ByVal vNewValue As System.Drawing.Color)
            tvDefBackColor = vNewValue
        End Set
    End Property

    Public Property EditBackColor() As System.Drawing.Color
        Get
            EditBackColor = tvEditBackColor
        End Get
        Set(ByVal vNewValue As System.Drawing.Color)
            tvEditBackColor = vNewValue
        End Set
    End Property

    Public Property AutoFocus() As Boolean
        Get
            AutoFocus = tvAutoFocus
        End Get
        Set(ByVal vNewValue As Boolean)
            tvAutoFocus = vNewValue
        End Set
    End Property

    ''' <summary>
    ''' The number of rows that fit fully in the visible area. It does not depend on how many nodes
    ''' exist.
    ''' </summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            PageCount = Me.VisibleCount
        End Get
    End Property

    ''' <summary>
    ''' Raises ClickX directly, without the focus, expansion or timing checks of tv_ClickX.
    ''' </summary>
    Public Sub DoClick()
        If Not Me.SelectedNode Is Nothing Then
            RaiseEvent ClickX()
        End If
    End Sub

    Public Function NodeExists(ByVal tvlvKey As String) As Boolean
        NodeExists = Not (Me.FindNode(tvlvKey) Is Nothing)
    End Function

    ''' <summary>
    ''' Searches the Name keys on all levels and returns the first match. When nothing matches,
    ''' indexing the empty result raises an error, and the error handler turns that into Nothing.
    ''' </summary>
    Public Function FindNode(ByVal tvlvKey As String) As TreeNode
        FindNode = Nothing
        On Error GoTo SubErr1
        FindNode = Me.Nodes.Find(tvlvKey, True)(0)
SubExit:
        Exit Function
SubErr1:
        Resume SubExit
    End Function

    Private ScrMousePtr As Integer


    Private Property ScreenMousePointer() As Integer
        Get
            ' Returns the last code that was set. If none was set, it maps the current cursor to
            ' 0, 11 or 13, and any other cursor gives 0.
            If ScrMousePtr > 0 Then
                ScreenMousePointer = ScrMousePtr
            ElseIf System.Windows.Forms.Cursor.Current Is Nothing Then
                ScreenMousePointer = 0
            ElseIf System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default Then
                ScreenMousePointer = 0
            ElseIf System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor Then
                ScreenMousePointer = 11
            ElseIf System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting Then
                ScreenMousePointer = 13
            Else
                ScreenMousePointer = 0
            End If
        End Get
        Set(ByVal vNewValue As Integer)
            ScrMousePtr = vNewValue
            Select Case ScrMousePtr
                Case 0
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Case 11
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Only the codes 0, 11 and 13 are accepted. Any other value raises run-time
                    ' error 5, and ScrMousePtr keeps that value.
                    Err.Raise(5)
            End Select
        End Set
    End Property

    'kopiert den Text aller markierten oder wenn nichts Markiert ist des gesamten
    'Items ins Clipboard
    '(CTRL-C, CTRL-U und CTRL-INS)
    Private Sub Copy_tv1(ByVal tv As System.Windows.Forms.TreeView, ByVal untereinander As Boolean)
        Dim msp As Integer
        Dim iNode As Integer
        Dim Text As String
        Dim Ct As String = ""
        Dim Cnt As Integer
        Cnt = tv.Nodes.Count
        ' An empty tree empties the clipboard.
        If Cnt = 0 Then
            Clipboard.Clear()
            Exit Sub
        End If

        '############| 3889. Mauszeiger zwischenspeichern (AppStarting) |###############
        msp = ScreenMousePointer
        ' The AppStarting cursor stays for at least 300 ms, measured by PauseTimer, so the copy is
        ' visible to the user even when it is instant.
        PauseTimer(300, 1)
        ScreenMousePointer = 13

        ' With a single root node, the selected node's text is copied, or the root node's text
        ' when nothing is selected. Otherwise all root node
        ' texts are copied, one per line with a trailing line break, so roots "A" and "B" give "A"
        ' & vbCrLf & "B" & vbCrLf. Child nodes are not included.
        If Cnt = 1 Then
            If Me.SelectedNode Is Nothing Then
                Text = Me.Nodes(0).Text
            Else
                Text = Me.SelectedNode.Text
            End If
            Clipboard.Clear()
            Clipboard.SetText(Text)
        Else
            For iNode = 0 To Me.Nodes.Count - 1
                Text = Me.Nodes(iNode).Text
                If Ct = "" Then
                    Ct = Text
                Else
                    Ct = Ct & vbCrLf & Text
                End If
            Next
            Clipboard.Clear()
            Clipboard.SetText(Ct & vbCrLf)
        End If

        ' Messages are processed while waiting, which is why KeyCodeCheck_tv guards against being
        ' entered again.
        Do While Not PauseTimer(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop

        '############| 3889. Mauszeiger wieder auf den zwischengespeicherten Wert setzen |#######
        ScreenMousePointer = msp

    End Sub


    ''' <summary>
    ''' Clears the selection only if a node is selected. The selection is cleared through the node's
    ''' own tree view.
    ''' </summary>
    Private Sub UnSelect_tv()
        Dim xNode As TreeNode
        xNode = SelectedNode
        If Not xNode Is Nothing Then
            If xNode.IsSelected Then
                xNode.TreeView.SelectedNode = Nothing
            End If
        End If
    End Sub

    Private Sub Find_tv(ByVal FindNext As Boolean)
        Dim findlvF_loaded As Boolean
        ' findF_Active blocks a second search from starting while the host is still handling
        ' xStartFind. An empty tree starts no search.
        If findF_Active Or (Me.Nodes.Count = 0) Then Exit Sub
        findF_Active = True
        RaiseEvent xStartFind(FindNext, findlvF_loaded)
        FindNextIsOk = findlvF_loaded
        findF_Active = False
    End Sub

    Private Sub KeyCodeCheck_tv(ByVal KeyCode As Integer, ByVal Shift As Integer, ByVal DisplaySearch As Boolean)

        ' The static flag blocks nested calls, for example a key event delivered while Copy_tv1 is
        ' pumping messages.
        Static AlreadyInUse As Boolean
        If AlreadyInUse Then Exit Sub
        AlreadyInUse = True

        ' Plain F3 repeats the search only in FindNext mode, and only when the previous search
        ' reported that it had loaded.
        If Shift = 0 Then
            ' ohne Ctrl: Suchen wiederholen
            If KeyCode = Keys.F3 Then
                If DisplaySearch Then
                    Call Find_tv(FindNextIsOk)
                End If

            End If
        ElseIf (Shift And 2) = 2 Then
            ' Ctrl gedrückt
            If KeyCode = Keys.F Then
                ' Suchen
                If DisplaySearch Then
                    Call Find_tv(False)
                End If
            ElseIf KeyCode = Keys.U Then
                'CTRL-U:
                Call Copy_tv1(Me, True)
            ElseIf KeyCode = Keys.Insert Or KeyCode = Keys.C Then
                'CTRL-C or CTRL-INS:
                Call Copy_tv1(Me, False)
            End If
        End If
        AlreadyInUse = False
    End Sub

    ''' <summary>
    ''' Passing DoSort as False removes the sorter and returns without sorting. Passing True creates
    ''' one TreeViewNodeComparer on first use, gives it the order and the node, and re-sorts the
    ''' tree.
    ''' </summary>
    Private Sub SortNode(ByVal xNode As TreeNode, ByVal Order As System.Windows.Forms.SortOrder, ByVal DoSort As Boolean)
        If DoSort Then
            If Me.TreeViewNodeSorter Is Nothing Then
                tvNodeSorter = New TreeViewNodeComparer
                Me.TreeViewNodeSorter = tvNodeSorter
            End If
        Else
            If Me.TreeViewNodeSorter Is Nothing Then Exit Sub
            Me.TreeViewNodeSorter = Nothing
            tvNodeSorter = Nothing
            Exit Sub
        End If
        tvNodeSorter.Order = Order
        tvNodeSorter.SortNode = xNode
        Me.Sort()
    End Sub

    ''' <summary>
    ''' Default indexer. For example, tv(node) = True sorts with the ascending default, and tv(node)
    ''' = False removes the sorter.
    ''' </summary>
    Default Public WriteOnly Property NodeSorted(ByVal xNode As TreeNode, Optional ByVal Order As SortOrder = SortOrder.Ascending) As Boolean
        Set(ByVal vnewvalue As Boolean)
            SortNode(xNode, Order, vnewvalue)
        End Set
    End Property

    Private WithEvents Timer1 As New System.Windows.Forms.Timer
    Private WithEvents Timer2 As New System.Windows.Forms.Timer
    Private WithEvents Timer3 As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Polled every 10 ms. When the 40 ms click wait is over and AfterSelect has not consumed the
    ''' click, the click is raised here.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If xTimer1(0, 2) Then
            Timer1.Enabled = False
            If tvMouseClicked Then
                tvMouseClicked = False
                tv_ClickX()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the keyboard wait is over, the click fires only if nothing has clicked in the meantime
    ''' and no mouse button is held down.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If xTimer2(0, 2) Then
            Timer2.Enabled = False
            If Not tvClickDone Then
                If Not tvMouseDown Then
                    tv_ClickX()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the 130 ms drag delay, the scheduled neighbour is scrolled into view, and the slot is
    ''' cleared so DragOver can schedule the next one.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        If xTimer3(0, 2) Then
            Timer3.Enabled = False
            If Not tvMakeVisibleNode Is Nothing Then
                tvMakeVisibleNode.EnsureVisible()
                tvMakeVisibleNode = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' The unfocused color is applied at creation. Get_KeybTimes fills KeybWaitValue, which becomes
    ''' the delay for keyboard-selection clicks.
    ''' </summary>
    Public Sub New()
        Call MyBase.New()
        Me.BackColor = tvDefBackColor
        Me.EditBackColor = tvEditBackColor
        Call Get_KeybTimes(KeybWaitValue, KeyBRepeatValue)
    End Sub

    Private tvMouseClicked As Boolean

    Private tvCollapsing As Boolean
    Private tvExpanding As Boolean

    ''' <summary>
    ''' Result of the last search start, passed as FindNext when F3 is pressed.
    ''' </summary>
    Private FindNextIsOk As Boolean
    Private findF_Active As Boolean

    '===========================< End of Class >=====================================================
End Class
