' Extends the WinForms ListView with VB6-style events, header-click sorting, keyboard shortcuts,
' clipboard copy, drag-out of selected rows and a hover tooltip for clipped cells in Details view.
' WndProc sends every mouse move to HandleMouseMove, which restarts a 300 ms deadline;
' ttMouseMoveTimer polls it and then calls HandleMouseMoveDone, which shows lblToolTip, and
' ttDurationTimer hides the label again. Selection changes that come from the keyboard raise a
' delayed ClickX through Timer_Keyb. The xTimer_ functions hold tick-count deadlines that the 10
' ms WinForms timers poll. The ctrl_lv2 helper is created 400 ms after construction and is used
' only once ctrl_lv2_loaded is set.
Option Explicit On

Imports System.Runtime.InteropServices

Public Class ctrl_lv
    Inherits System.Windows.Forms.ListView

#Region "Events"
    ''' <summary>
    ''' Raised through lv_ClickX, by lv_DoubleClickX when asked to, and directly after Ctrl+A and
    ''' Ctrl+N.
    ''' </summary>
    Public Event ClickX()
    Public Event DblClick()
    ''' <summary>
    ''' Shift is a VB6 mask built from the Shift, Ctrl and Alt flags; it is raised before
    ''' KeyCodeCheck handles the built-in shortcuts.
    ''' </summary>
    Public Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    ''' <summary>
    ''' A handler that sets KeyAscii to 0 makes lv_KeyPress mark the key as handled.
    ''' </summary>
    Public Event KeyPressX(ByRef KeyAscii As Integer)
    Public Event MouseDownX(ByVal mButton As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    ''' <summary>
    ''' Starts as True; a handler that sets SortOk to False stops lv_ColumnClick from sorting by the
    ''' clicked column.
    ''' </summary>
    Public Event ColumnClickX(ByRef SortOk As Boolean)
    ''' <summary>
    ''' The handler reports through findlvF_loaded whether a find window came up; FindInLv stores
    ''' that in FindNextIsOk for the next F3.
    ''' </summary>
    Public Event xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean)
    ''' <summary>
    ''' Asked once per left-button press, when a drag starts; DragIsOk must be set to True for the
    ''' rows to be dragged.
    ''' </summary>
    Public Event xStartDrag(ByRef DragIsOk As Boolean)
#End Region

#Region "Declares"
    ''' <summary>
    ''' Polls the deadline armed in lv_ItemSelectionChanged and raises a delayed click once it
    ''' passes.
    ''' </summary>
    Private WithEvents Timer_Keyb As Timer = New Timer
    Private WithEvents Timer_Search As Timer = New Timer
    ''' <summary>
    ''' Fires once, 400 ms after construction, to create the ctrl_lv2 helper.
    ''' </summary>
    Private WithEvents Timer_Init As Timer = New Timer
    ''' <summary>
    ''' Fires once, 100 ms after a click on the tooltip label, to send a synthetic mouse move.
    ''' </summary>
    Private WithEvents Timer_WMMsg As Timer = New Timer

    Private lvToolTip As String = ""

    ''' <summary>
    ''' Both tooltip timers tick every 10 ms and only check a tick-count deadline kept by
    ''' xTimer_Duration or xTimer_MouseMove.
    ''' </summary>
    Private WithEvents ttDurationTimer As Timer = New Timer
    Private WithEvents ttMouseMoveTimer As Timer = New Timer
    ''' <summary>
    ''' While sorting is active this is the same object as ListViewItemSorter, so SortColumn and
    ''' SortKey can change its Order and SortColumn.
    ''' </summary>
    Private lvColumnSorter As ListViewItemComparer
    Private lvColumnHeader As ctrl_lv2
#End Region

    ''' <summary>
    ''' A child label placed over a clipped cell to show its full text; a click on it is passed on
    ''' to the list as a left click.
    ''' </summary>
    Private WithEvents lblToolTip As Label


    ''' <summary>
    ''' The back color used while the control has no focus; lv_GotFocus and lv_LostFocus switch
    ''' between this color and lvEditBackColor.
    ''' </summary>
    Private lvDefBackColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    Private lvEditBackColor As System.Drawing.Color = System.Drawing.SystemColors.Window
    Private lvKey As String

    ''' <summary>
    ''' The last width in pixels set by FitColumnWidth0 or FitColumnWidth1.
    ''' </summary>
    Private lvFitColumnWidth As Integer
    ''' <summary>
    ''' The column sorted last, so a second click on the same header reverses the order.
    ''' </summary>
    Private lvLastSortColumn As Integer

    ''' <summary>
    ''' Drag state for the current press: -1 means the decision is still open, 0 means refused, Move
    ''' means the drag started. It starts at 0 and becomes -1 on any mouse move without the left
    ''' button.
    ''' </summary>
    Private DragAllowedEffects As Integer
    ''' <summary>
    ''' The mouse-down point that lv_MouseMove measures the 5-pixel drag threshold from.
    ''' </summary>
    Private MouseX As Integer
    Private MouseY As Integer

    Private lvDetectSubItem As Boolean
    ''' <summary>
    ''' RowIndex and ColumnIndex are filled by the hit test under the cursor; the Before pair holds
    ''' the cell whose tooltip was last handled, or -1 for none.
    ''' </summary>
    Private RowIndex As Integer
    Private ColumnIndex As Integer
    Private ColumnIndexBefore As Integer
    Private RowIndexBefore As Integer

    ''' <summary>
    ''' A Graphics object created on first use for measuring text and kept until Dispose.
    ''' </summary>
    Private g As Graphics
    ''' <summary>
    ''' The last cursor position in client coordinates, set by ColumnIndexUnderCursor and reused to
    ''' build the synthetic click and mouse-move messages.
    ''' </summary>
    Private pt As System.Drawing.Point

    Private lvHasFocus As Boolean
    Private lvAutoFocus As Boolean
    Private lvClickDone As Boolean
    ''' <summary>
    ''' True between mouse down and mouse up (it is also cleared on focus), so selection changes
    ''' during a press count as mouse selection, not keyboard selection.
    ''' </summary>
    Private lvMouseDown As Boolean
    Private lvShiftOnMouseDown As Boolean
    ''' <summary>
    ''' Set when a selection change happens while the button is down in MultiSelect mode; lv_MouseUp
    ''' then raises a single click for the whole rectangle.
    ''' </summary>
    Private MouseRectangleSelected As Boolean
    Private lvAllowDrag As Boolean
    Private lvControlAOk As Boolean

    ''' <summary>
    ''' True only for a right-button press without modifiers; lv_ClickX copies it to
    ''' lvRightButtonBefore and then clears it.
    ''' </summary>
    Private lvRightButton As Boolean
    Private lvRightButtonBefore As Boolean

    Private lvDisplayFind As Boolean = True
    Private lvSearchNext As Boolean
    ''' <summary>
    ''' Guards FindInLv against re-entry while its event handler runs.
    ''' </summary>
    Private findF_Active As Boolean
    ''' <summary>
    ''' Passed to FindInLv by F3, so F3 searches for the next match only after a find window has
    ''' loaded.
    ''' </summary>
    Private FindNextIsOk As Boolean

    Private BackColorDisabled As Boolean
    ''' <summary>
    ''' Makes lv_ItemSelectionChanged skip exactly one event, so selections made in code raise no
    ''' delayed click.
    ''' </summary>
    Private DisableNextSelectionChanged As Boolean

    Private xData As DataObject

    ''' <summary>
    ''' The keyboard delay and repeat times, filled by Get_KeybTimes; the delay sets how long a
    ''' keyboard selection waits before its click.
    ''' </summary>
    Private KeybWaitTime As Integer
    Private KeybRepeatTime As Integer
    ''' <summary>
    ''' Set only after ctrl_lv2 was built without an exception; it guards every use of
    ''' lvColumnHeader.
    ''' </summary>
    Private ctrl_lv2_loaded As Boolean
    ''' <summary>
    ''' Set when the tooltip times out, so the next mouse move does not arm the tooltip again at
    ''' once.
    ''' </summary>
    Private IgnoreNextMove As Boolean

    ''' <summary>
    ''' Sets Details view with full-row selection and keeps the selection visible without focus.
    ''' Both "Before" indices start at -1 so the first hover counts as a new cell.
    ''' </summary>
    Public Sub New()
        View = View.Details
        FullRowSelect = True
        HideSelection = False
        BackColor = lvDefBackColor
        EditBackColor = lvEditBackColor
        ColumnIndexBefore = -1
        RowIndexBefore = -1
        lvDetectSubItem = True

        lblToolTip = New Label
        With lblToolTip
            .Parent = Me
            .AutoSize = True
            .BackColor = System.Drawing.SystemColors.Info
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            .Text = "ITEMTEXT"
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            .Visible = False
        End With

        g = Nothing
        lvControlAOk = True
        ' Both values are passed ByRef and are filled here before any selection timing uses them.
        Get_KeybTimes(KeybWaitTime, KeybRepeatTime)
        ' The ctrl_lv2 helper is built only after this delay, in Timer_Init_Tick, not during
        ' construction.
        Timer_Init.Interval = 400
        Timer_Init.Start()
        ' These intervals only set how often the deadlines are checked; the tooltip delays
        ' themselves come from xTimer_MouseMove and xTimer_Duration.
        ttDurationTimer.Interval = 10
        ttMouseMoveTimer.Interval = 10
    End Sub

#Region "Events"
    ''' <summary>
    ''' Handles WM_MOUSEMOVE before the base class processes it, so hover tracking runs for every
    ''' move; every message still goes on to MyBase.WndProc.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg

            Case WM_MOUSEMOVE
                HandleMouseMove(m)
            Case WM_LBUTTONDOWN, WM_LBUTTONUP
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Restarts the 300 ms hover deadline on each move over a cell and hides the tooltip as soon as
    ''' the cursor reaches a different cell. Off a cell, or outside Details view, it resets the
    ''' tracked cell and stops the polling.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Protected Sub HandleMouseMove(ByRef m As Message)
        ' Swallows the single move that follows a tooltip timeout, so the label is not scheduled
        ' again over the same cell.
        If IgnoreNextMove Then
            IgnoreNextMove = False
            Exit Sub
        End If

        ' Sub-item tracking works only in Details view and when AllowDetectSubItem is True;
        ' otherwise any pending tooltip is cancelled.
        If View <> View.Details OrElse lvDetectSubItem = False Then
            RowIndexBefore = -1
            ColumnIndexBefore = -1
            If ttMouseMoveTimer.Enabled Then
                ttMouseMoveTimer.Stop()
                lblToolTip.Visible = False
            End If
            Exit Sub
        End If

        ' The hit test fills RowIndex ByRef and returns the sub-item index; both are -1 when the
        ' point is not on an item.
        ColumnIndex = ColumnIndexUnderCursor(RowIndex)
        If RowIndex < 0 OrElse ColumnIndex < 0 Then
            RowIndexBefore = -1
            ColumnIndexBefore = -1
            If ttMouseMoveTimer.Enabled Then
                ttMouseMoveTimer.Stop()
                lblToolTip.Visible = False
            End If
            Exit Sub
        End If

        If (ColumnIndex <> ColumnIndexBefore) OrElse (RowIndex <> RowIndexBefore) Then
            If lblToolTip.Visible Then
                lblToolTip.Visible = False
            End If
        End If

        ' Each move pushes the deadline 300 ms further, so the tooltip appears only after the
        ' mouse has rested for that long.
        xTimer_MouseMove(300, 1)
        If Not ttMouseMoveTimer.Enabled Then
            ttMouseMoveTimer.Start()
        End If

        ' Hides the header helper's tooltip while the mouse is over the rows, so only one tooltip
        ' is visible at a time.
        If ctrl_lv2_loaded Then
            If lvColumnHeader.lblToolTip.Visible Then
                lvColumnHeader.ColumnIndexBefore = -1
                lvColumnHeader.lblToolTip.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs when the hover deadline passes. It measures the cell text and shows lblToolTip over the
    ''' cell only if the column is too narrow for it, then arms a 4-second hide; exceptions are
    ''' ignored.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub HandleMouseMoveDone()
        If View <> View.Details OrElse lvDetectSubItem = False Then
            ColumnIndex = -1
            Exit Sub
        End If

        ColumnIndex = ColumnIndexUnderCursor(RowIndex)
        If ColumnIndex < 0 Then Exit Sub

        Dim xItemText As String
        Dim xSize As System.Drawing.SizeF
        Dim tmp As Label
        Dim pt As System.Drawing.Point

        ' Work is done only when the hovered cell changed, so resting on a cell whose tooltip was
        ' already handled does nothing.
        If (ColumnIndex <> ColumnIndexBefore) OrElse (RowIndex <> RowIndexBefore) Then
            RowIndexBefore = RowIndex
            ColumnIndexBefore = ColumnIndex

            Try
                ' Created once and reused for all later measurements; Dispose releases it.
                If g Is Nothing Then
                    g = Me.CreateGraphics
                End If
                xItemText = Me.Items(RowIndex).SubItems(ColumnIndex).Text
                xSize = g.MeasureString(xItemText, Me.Font)
                ' The measured width is widened by half the UCaseCount result plus 2 pixels; for
                ' example 100 px with a result of 10 becomes 100 + 5 + 2 = 107.
                xSize.Width += (UCaseCount(xItemText) \ 2) + 2
                ' Shows the label only when the column is narrower than the estimate plus 7; with
                ' 107 this means columns narrower than 114 px.
                If (Me.Columns(ColumnIndex).Width < (xSize.Width + 7)) Then
                    tmp = lblToolTip

                    pt.X = Items(RowIndex).SubItems(ColumnIndex).Bounds.Left
                    pt.Y = Items(RowIndex).SubItems(ColumnIndex).Bounds.Top

                    tmp.Text = xItemText
                    ' Moves the label left so it stays inside the control: 21 pixels from the
                    ' right edge when Scrollable, 4 pixels otherwise. The Text is set first, so
                    ' the AutoSize width is the new one.
                    If Scrollable Then
                        If (pt.X + tmp.Width) > (Me.Width - 21) Then
                            pt.X = Me.Width - (tmp.Width + 21)
                        End If
                    Else
                        If (pt.X + tmp.Width) > (Me.Width - 4) Then
                            pt.X = Me.Width - (tmp.Width + 4)
                        End If
                    End If

                    tmp.Left = pt.X
                    tmp.Top = pt.Y

                    tmp.Visible = True
                    tmp.BringToFront()
                    tmp = Nothing

                    ' The label hides itself after 4000 ms through ttDurationTimer_Tick.
                    xTimer_Duration(4000, 1)
                    ttDurationTimer.Start()
                Else
                    lblToolTip.Visible = False
                    ' Arms a zero wait, so a duration check that is still pending passes at once.
                    xTimer_Duration(0, 1)
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Reads the cursor position into the shared pt field and returns the sub-item under it,
    ''' filling the row index through iItem.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Function ColumnIndexUnderCursor(ByRef iItem As Integer) As Integer
        pt = Me.PointToClient(Cursor.Position)

        Return Me.GetColumnUnderPoint(pt, iItem)
    End Function

    ''' <summary>
    ''' Returns the position of the horizontal or vertical scroll bar, or -1 when GetScrollInfo
    ''' fails.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Function GetScrollPosition(ByVal horizontalBar As Boolean) As Integer
        Dim bar As Integer
        If horizontalBar Then
            bar = SB_HORZ
        Else
            bar = SB_VERT
        End If
        Dim si As New SCROLLINFO
        si.fMask = SIF_POS
        Dim result As Integer
        If GetScrollInfo(Me.Handle, bar, si.cbSize) Then
            result = si.nPos
        Else
            result = -1
        End If
        Return result
    End Function

    ''' <summary>
    ''' Counts a hit only when the point lies on an item, using the LVIHT_ONITEM flag.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Function GetColumnUnderPoint(ByVal pt As System.Drawing.Point, ByRef iItem As Integer) As Integer
        Return ItemControlHitTest(pt, LVIHT_ONITEM, iItem)
    End Function


    ''' <summary>
    ''' Sends LVM_SUBITEMHITTEST for the point and reads flags, iItem and iSubItem from htInfo; if
    ''' the requested flag is not set, both the row and the column come back as -1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Function ItemControlHitTest(ByVal pt As System.Drawing.Point, ByVal flag As Integer, ByRef iItem As Integer) As Integer
        Dim htInfo As LVHITTESTINFO = New LVHITTESTINFO
        htInfo.pt_x = pt.X
        htInfo.pt_y = pt.Y
        SendMessageHITTESTINFO(Me.Handle, LVM_SUBITEMHITTEST, 0, htInfo.pt_x)
        If (htInfo.flags And flag) Then
            iItem = htInfo.iItem
            Return htInfo.iSubItem
        Else
            iItem = -1
            Return -1
        End If
    End Function
#End Region

#Region "ListView specials"
    ''' <summary>
    ''' The common path for every click the control raises, whether real, keyboard-driven, drag or
    ''' rectangle.
    ''' </summary>
    Private Sub lv_ClickX()
        lvClickDone = True
        ' Keeps the right-button state of this click for the RightButton property before it is
        ' cleared.
        lvRightButtonBefore = lvRightButton

        RaiseEvent ClickX()
        If lvRightButton Then
            lvRightButton = False
        End If
        ' Marks the time of this click; lv_MouseUp requires 200 ms to have passed before it raises
        ' a click for a rectangle selection.
        xTimer_Click(200, 1)
    End Sub

    ''' <summary>
    ''' RaiseClick is True for the Enter key, so a ClickX comes before DblClick just as with a real
    ''' double click.
    ''' </summary>
    Private Sub lv_DoubleClickX(ByVal RaiseClick As Boolean)
        If RaiseClick Then
            lvClickDone = True
            RaiseEvent ClickX()
        End If
        RaiseEvent DblClick()

    End Sub

    ''' <summary>
    ''' Deselects the first selected item again and again until none is left. Each deselection
    ''' suppresses its own selection-changed event, so no delayed click is raised.
    ''' </summary>
    Public Sub UnSelectAll()
        Dim lItem As ListViewItem = Nothing
        Do While True
            If SelectCount < 1 Then
                If lItem Is Nothing Then Exit Do
                lItem = Nothing
                Exit Sub
            End If

            lItem = SelectedItems(0)

            If lItem.Selected Then
                ' Set once per item just before that item changes, because lv_ItemSelectionChanged
                ' clears it on every event.
                DisableNextSelectionChanged = True
                lItem.Selected = False
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Selects every item that is not yet selected, suppressing the selection-changed event of each
    ''' one.
    ''' </summary>
    Public Sub SelectAll()
        Dim lItem As ListViewItem = Nothing
        Dim i As Integer

        For i = 0 To Me.Count - 1
            lItem = Items.Item(i)

            If Not lItem.Selected Then
                DisableNextSelectionChanged = True
                lItem.Selected = True
            End If
        Next
        If lItem IsNot Nothing Then
            lItem = Nothing
        End If
    End Sub

    Public Property lKey As String
        Get
            Return lvKey
        End Get
        Set(ByVal value As String)
            lvKey = value
        End Set
    End Property

    ''' <summary>
    ''' The number of rows that fit fully in the visible area, from LVM_GETCOUNTPERPAGE;
    ''' SelectKeyItem uses it to center an item.
    ''' </summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            Return SendMessage0(Me.Handle.ToInt32, LVM_GETCOUNTPERPAGE, 0, 0)
        End Get
    End Property

    ''' <summary>
    ''' Prefers the focused item. If none is focused it takes the first selected item and tries to
    ''' focus it, ignoring any error; it returns Nothing for an empty list or an empty selection.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As ListViewItem
        Get
            If Count = 0 Then Return Nothing

            Dim lItem As ListViewItem = FocusedItem
            If lItem IsNot Nothing Then Return lItem

            If SelectCount = 0 Then Return Nothing

            lItem = SelectedItems(0)
            If lItem.Focused = False Then
                ' Focusing may fail; the error is ignored and the item is still returned.
                On Error Resume Next
                lItem.Focused = True
                On Error GoTo 0
            End If

            Return lItem
        End Get
    End Property

    ''' <summary>
    ''' Iterates the selection with a 0-based index that is increased after each read: start at 0
    ''' and call until Nothing comes back.
    ''' </summary>
    Public Function Get_NextSelected(ByRef xindex As Integer) As ListViewItem

        Dim xCount As Integer = SelectCount

        If xCount = 0 Then
            Return Nothing
        Else
            If xindex >= xCount Then
                Return Nothing
            Else
                Dim lItem As ListViewItem = SelectedItems(xindex)
                xindex += 1
                Return lItem
            End If
        End If

    End Function

    ''' <summary>
    ''' Increases the index before it reads: start at -1. With two items selected the calls return
    ''' item 0, then item 1, then Nothing, and the index resets to -1 for the next pass.
    ''' </summary>
    Public Function Get_NextSelected0(ByRef xindex As Integer) As ListViewItem
        Dim xCount As Integer = SelectCount
        If xCount = 0 Then
            Return Nothing
        Else
            xindex += 1
            If xindex >= xCount Then
                xindex = -1
                Return Nothing
            Else
                Return SelectedItems(xindex)
            End If
        End If
    End Function


    Public Property ToolTipText() As String
        Get
            Return Me.lvToolTip
        End Get
        Set(ByVal value As String)
            lvToolTip = value
        End Set
    End Property


    ''' <summary>
    ''' Only stores the color; it is applied on the next LostFocus or on a mouse move that finds a
    ''' different color.
    ''' </summary>
    Public Property BackColorDefault() As System.Drawing.Color
        Get
            Return lvDefBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            If value.Equals(lvDefBackColor) Then Exit Property
            lvDefBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Applied when focus arrives, and on mouse moves while focused, unless DisableBackColorAutoSet
    ''' is True.
    ''' </summary>
    Public Property EditBackColor() As System.Drawing.Color
        Get
            Return lvEditBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            If value.Equals(lvEditBackColor) Then Exit Property
            lvEditBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' When True, moving the mouse over the unfocused control gives it focus; errors from Focus are
    ''' ignored.
    ''' </summary>
    Public Property AutoFocus() As Boolean
        Get
            Return lvAutoFocus
        End Get
        Set(ByVal value As Boolean)
            lvAutoFocus = value
        End Set
    End Property

    Public Property Icons() As ImageList
        Get
            Return LargeImageList
        End Get
        Set(ByVal value As ImageList)
            LargeImageList = value
        End Set
    End Property
    Public Property SmallIcons() As ImageList
        Get
            Return SmallImageList
        End Get
        Set(ByVal value As ImageList)
            SmallImageList = value
        End Set
    End Property

    Public Shadows ReadOnly Property ColumnHeaders() As ColumnHeaderCollection
        Get
            ColumnHeaders = Columns
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Shadows ReadOnly Property ListItems() As ListViewItemCollection
        Get
            ListItems = Items
        End Get
    End Property

    ''' <summary>
    ''' Writes sub-item text by row and column, adding empty sub-items until the column exists. For
    ''' a row with 2 sub-items, writing column 3 adds two empty ones and then sets the text; invalid
    ''' rows are ignored.
    ''' </summary>
    Default Public WriteOnly Property xSubItems(ByVal ItemIndex As Integer, ByVal SubItemIndex As Integer) As String
        Set(ByVal value As String)
            If ItemIndex < 0 OrElse ItemIndex >= Items.Count Then Exit Property
            ' Index 0 is the item text itself, so only columns from 1 on can be written here.
            If SubItemIndex < 1 Then Exit Property
            While Items.Item(ItemIndex).SubItems.Count <= SubItemIndex
                Items.Item(ItemIndex).SubItems.Add("")
            End While
            Items.Item(ItemIndex).SubItems(SubItemIndex).Text = value
        End Set
    End Property

    ''' <summary>
    ''' The count of selected items (Mono's list view answers no native LVM_GETSELECTEDCOUNT).
    ''' </summary>
    Public ReadOnly Property SelectCount() As Integer
        Get
            Return Me.SelectedItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Joins the texts of the selected items with the delimiter followed by a space and stops after
    ''' MaxItemsInText entries. With a limit of 2, delimiter "," and A, B, C selected the result is
    ''' "A, B, ...".
    ''' </summary>
    Public Function SelectedItemsString(ByVal MaxItemsInText As Integer, ByVal xDelimiter As String) As String

        Dim i As Integer
        Dim xCount As Integer
        Dim xValue As String = ""

        xCount = SelectCount
        If xCount = 0 Then
            Return ""
        Else
            Dim cIndex As Integer
            For i = 0 To xCount - 1
                ' An empty running text counts as the first entry, so if the first item has empty
                ' text the next item is taken as the first.
                If xValue = "" Then
                    xValue = Me.SelectedItems(i).Text
                    cIndex = 1
                Else
                    cIndex += 1
                    If cIndex > MaxItemsInText Then
                        xValue = xValue & xDelimiter & " ..."
                        Exit For
                    End If
                    xValue = xValue & xDelimiter & " " & Me.SelectedItems(i).Text
                End If
            Next
        End If

        Return xValue

    End Function

    ''' <summary>
    ''' The right-button state of the most recent click, kept by lv_ClickX.
    ''' </summary>
    Public ReadOnly Property RightButton() As Boolean
        Get
            Return lvRightButtonBefore
        End Get
    End Property

    Public ReadOnly Property CheckCount As Integer
        Get
            Return CheckedItems.Count
        End Get
    End Property
    '--------------------------------------------------------------*
#End Region


#Region "ColumnClick"
    '--------------------------------------------------------------*
    Private Sub ClearColumnSorter()
        ' Does anything only while a sorter is set: it removes the comparer, turns off Sorting and
        ' clears every header icon.
        If ListViewItemSorter IsNot Nothing Then
            ListViewItemSorter = Nothing
            lvColumnSorter = Nothing
            Me.Sorting = SortOrder.None
            SetColumnIcon(-1, SortOrder.None)
        End If
    End Sub

    ''' <summary>
    ''' Shows image 0 on the sorted header for ascending order and image 1 for any other order, and
    ''' clears the icon of every other column. Nothing happens without a SmallImageList.
    ''' </summary>
    Private Sub SetColumnIcon(Column As Integer, Order As SortOrder)
        If SmallImageList Is Nothing Then Exit Sub
        ' Any error jumps to label 1, which resumes at label 0, so an error ends the loop quietly.
        On Error GoTo 1
        For i As Integer = 0 To Columns.Count - 1
            If i = Column Then
                If Order = SortOrder.Ascending Then
                    Columns(i).ImageIndex = 0
                Else
                    Columns(i).ImageIndex = 1
                End If
            Else
                If Columns(i).ImageIndex <> -1 Then
                    Columns(i).ImageIndex = -1
                    Columns(i).TextAlign = Columns(i).TextAlign
                End If
            End If
        Next
0:      Exit Sub
1:      Resume 0
    End Sub

    ''' <summary>
    ''' Reads -1 when no sorter is set. Writing -1 clears sorting; a valid column sorts by it in the
    ''' order given by the current Sorting property; any other value is ignored.
    ''' </summary>
    Public Property SortKey() As Integer
        Get
            If ListViewItemSorter Is Nothing Then
                Return -1
            Else
                Return lvColumnSorter.SortColumn
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value = -1 Then
                ClearColumnSorter()
            ElseIf Value >= 0 AndAlso Value < ColumnHeaders.Count Then
                If ListViewItemSorter Is Nothing Then
                    lvColumnSorter = New ListViewItemComparer
                    ListViewItemSorter = lvColumnSorter
                End If
                ' Takes the order from Sorting, not from the current state, so setting the key
                ' does not toggle the order the way a header click does.
                lvColumnSorter.Order = Sorting
                lvColumnSorter.SortColumn = Value
                lvLastSortColumn = Value
                Sort()
                SetColumnIcon(Value, lvColumnSorter.Order)
            End If
        End Set
    End Property


    '----------------------------------------------------------------------------------------

    Private Sub SortColumn(Column As Integer)
        ' On a new sorter, or one whose Order is None, a click sorts ascending. Clicking the same
        ' column again switches between ascending and descending, and a different column starts
        ' ascending.
        Dim do_change_order As Boolean

        If Me.ListViewItemSorter Is Nothing Then
            lvColumnSorter = New ListViewItemComparer
            ListViewItemSorter = lvColumnSorter
        Else
            ' Reverses the order only when the existing sorter already has a direction; an Order
            ' of None makes the next click sort ascending.
            do_change_order = (lvColumnSorter.Order <> SortOrder.None)
        End If

        If do_change_order Then
            If Column = lvLastSortColumn Then
                ' Reverse the current sort direction for this column.
                If (lvColumnSorter.Order = SortOrder.Ascending) Then
                    lvColumnSorter.Order = SortOrder.Descending
                Else
                    lvColumnSorter.Order = SortOrder.Ascending
                End If

            Else
                ' Sort a new column and use the default sort order.
                lvColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            lvColumnSorter.Order = SortOrder.Ascending
            do_change_order = True
        End If

        'Set the column number that is to be sorted.
        lvColumnSorter.SortColumn = Column

        'Perform the sort with these new sort options.
        Sort()
        SetColumnIcon(Column, lvColumnSorter.Order)

        ' Stored after sorting, so the next click on this header reverses the order.
        lvLastSortColumn = Column
        '-----------------------------------------------------------------------
    End Sub
#End Region

#Region "SelectKeyItem"
    '--------------------------------------------------------------*
    Public Sub SelectKeyItem(ByVal FindKey As String, ByVal DoUnSelect As Boolean, ByVal IsMultiSelect As Boolean, ByVal DoEnsureVisible As Boolean)
        ' Selects or deselects the item whose Name is FindKey and can scroll it to the middle of
        ' the page in Details view. A missing key or an empty list does nothing, and errors end
        ' the call quietly.
        On Error GoTo 10
        Dim lvCount As Integer = Items.Count
        If lvCount = 0 Then Exit Sub

        ' In single-select use the whole selection is cleared first, so only the key item ends up
        ' selected.
        If Not IsMultiSelect Then UnSelectAll()

        Dim pc As Integer
        Dim pc2 As Integer
        Dim pc3 As Integer

        ' Values for centering: with 10 rows per page pc2 = 5 and pc3 = 1, so for index 40 rows 36
        ' and 45 are made visible, which frames item 40 in the middle of 10 rows.
        pc = PageCount
        pc2 = pc \ 2
        If (pc Mod 2) = 0 Then
            pc3 = 1
        Else
            pc3 = 0
        End If

        Dim lIndex As Integer

        ' Uses the current item without a key lookup when it already has the requested key.
        If SelectedItem IsNot Nothing AndAlso SelectedItem.Name = FindKey Then
            lIndex = SelectedItem.Index
        Else
            If Not ItemExists(FindKey) Then Exit Sub
            lIndex = Items(FindKey).Index
        End If

        ' Changes the item only if its state is not yet the requested one; DoUnSelect True
        ' deselects and unfocuses, False selects and focuses.
        If Items(lIndex).Selected = DoUnSelect Then
            Me.DisableNextSelectionChanged = True
            Items(lIndex).Selected = Not DoUnSelect
            Items(lIndex).Focused = Not DoUnSelect
        End If

        If Not DoEnsureVisible Then Exit Sub


        If View = View.Details Then
            ' Makes the row above and then the row below visible, clamped to the first and last
            ' item, so the item ends up near the middle.
            Items(maxI(lIndex - (pc2 - pc3), 0)).EnsureVisible()
            Items(minI(lIndex + pc2, lvCount - 1)).EnsureVisible()
        Else

            Items(lIndex).EnsureVisible()
        End If


0:      Exit Sub
10:     Resume 0
    End Sub
    '--------------------------------------------------------------*
#End Region

#Region "ItemExists"
    '--------------------------------------------------------------*
    Public Function ItemExists(ByVal ItemKey As String) As Boolean
        ' A lookup that fails, or raises an error, resumes at label 0 and returns the default
        ' False.
        On Error GoTo 1
        Return Items(ItemKey).Name = ItemKey
0:      Exit Function
1:      Select Case Err.Number
            Case Else

        End Select
        Resume 0
    End Function
    '--------------------------------------------------------------*
#End Region

#Region "More Procedures"
    '--------------------------------------------------------------*
    Public Function GetFirstVisible() As ListViewItem
        Return TopItem
    End Function

    ''' <summary>
    ''' Tags the last column, so call it right after adding a column; the list needs at least one
    ''' column.
    ''' </summary>
    Public Sub SetColumnTag(ByVal xTag As String)
        Dim lColumn As Integer = Columns.Count - 1

        Columns(lColumn).Tag = xTag
    End Sub

    ''' <summary>
    ''' Returns "" both for an index past the last column and for a column without a Tag.
    ''' </summary>
    Public Function GetColumnTag(ByVal Column As Integer) As String
        If Column < Columns.Count Then
            If Columns.Item(Column).Tag Is Nothing Then
                Return ""
            Else
                Return CType(Columns.Item(Column).Tag, String)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Reports the first column whose Tag matches; Column is left unchanged when none matches.
    ''' </summary>
    Public Function GetColumnTagIndex(ByVal xTag As String, ByRef Column As Integer) As Boolean
        Dim i As Integer
        Dim s As String

        For i = 0 To Columns.Count - 1
            s = CType(Columns.Item(i).Tag, String)
            If s = xTag Then
                Column = i
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Gives the 0-based column the width that remains after all other columns and 22 pixels, but
    ''' never less than MinWidthPixel. For example a width of 500 with 300 px of other columns gives
    ''' 178.
    ''' </summary>
    Public Sub FitColumnWidth0(ByVal Column0 As Integer, ByVal MinWidthPixel As Integer)
        Dim AllWidth As Integer
        Dim i As Integer
        Dim lCount As Integer = Columns.Count
        If Column0 >= lCount Then Exit Sub

        For i = 0 To lCount - 1
            If i <> Column0 Then
                AllWidth += Columns(i).Width
            End If
        Next
        lvFitColumnWidth = maxI(MinWidthPixel, Me.Width - (AllWidth + 22))
        Columns(Column0).Width = lvFitColumnWidth
    End Sub

    ''' <summary>
    ''' The same as FitColumnWidth0, but with a 1-based column and a minimum in twips, divided by 15
    ''' to get pixels; 750 twips gives 50 pixels.
    ''' </summary>
    Public Sub FitColumnWidth1(ByVal Column1 As Integer, ByVal MinWidthTwips As Integer)
        Dim AllWidth As Integer
        Dim i As Integer

        Dim lCount As Integer = Columns.Count
        If Column1 > lCount Then Exit Sub

        For i = 1 To lCount
            If i <> Column1 Then
                AllWidth += Columns(i - 1).Width
            End If
        Next
        lvFitColumnWidth = maxI(MinWidthTwips \ 15, Me.Width - (AllWidth + 22))
        Columns(Column1 - 1).Width = lvFitColumnWidth
    End Sub


    Public ReadOnly Property GetFitColumnWidth0() As Integer
        Get
            Return lvFitColumnWidth
        End Get
    End Property

    ''' <summary>
    ''' The fitted width converted back to twips at 15 twips per pixel.
    ''' </summary>
    Public ReadOnly Property GetFitColumnWidth1() As Integer
        Get
            Return lvFitColumnWidth * 15
        End Get
    End Property

    ''' <summary>
    ''' True when Shift was held at the last mouse down, or after lv_MouseUp raised a click for a
    ''' rectangle selection.
    ''' </summary>
    Public ReadOnly Property ShiftSelected() As Boolean
        Get
            Return lvShiftOnMouseDown
        End Get
    End Property


    ''' <summary>
    ''' Raises a click for the focused item, or for the only selected item when none is focused;
    ''' with several selected and none focused it does nothing.
    ''' </summary>
    Public Sub DoClick(Optional ByVal DoSelect As Boolean = True)
        Dim lvItem As ListViewItem = FocusedItem
        If lvItem Is Nothing Then
            If SelectCount <> 1 Then Exit Sub
            lvItem = SelectedItems(0)
        End If
        If lvItem.Selected Then

        Else
            If DoSelect Then lvItem.Selected = True
        End If
        lv_ClickX()
        lvItem = Nothing
    End Sub
#End Region

#Region "Main Procedures"
    ''' <summary>
    ''' True also removes the columns through the base Clear; False keeps them. Either way sorting
    ''' is reset, because the comparer's column may no longer apply.
    ''' </summary>
    Public Overloads Sub Clear(ByVal IncludeColumnHeaders As Boolean)
        If IncludeColumnHeaders Then
            MyBase.Clear()
        Else
            Items.Clear()
        End If
        ClearColumnSorter()
    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Sorting follows only if no ColumnClickX handler set SortOk to False.
    ''' </summary>
    Private Sub lv_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles MyClass.ColumnClick
        Dim SortOk As Boolean = True
        RaiseEvent ColumnClickX(SortOk)
        If SortOk Then SortColumn(e.Column)
    End Sub

    ''' <summary>
    ''' A click on empty space, with no focused item, raises no ClickX.
    ''' </summary>
    Private Sub lv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.Click
        If FocusedItem IsNot Nothing Then    '20070720
            lv_ClickX()
        End If
    End Sub

    ''' <summary>
    ''' Double clicks that follow a plain right-button press are ignored.
    ''' </summary>
    Private Sub lv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.DoubleClick
        If lvRightButton Then Exit Sub
        lv_DoubleClickX(False)
    End Sub

    ''' <summary>
    ''' Turns selection changes that do not come from the mouse into a ClickX delayed by the
    ''' keyboard delay. Changes that come from a rectangle drag are only marked, so lv_MouseUp
    ''' raises one click for them.
    ''' </summary>
    Private Sub lv_ItemSelectionChanged(ByVal sender As Object, ByVal e As ListViewItemSelectionChangedEventArgs) Handles MyClass.ItemSelectionChanged

        ' Skips one event after a selection change made in code.
        If DisableNextSelectionChanged Then
            DisableNextSelectionChanged = False
            Exit Sub
        End If '20061008

        If Not lvRightButton Then
            If e.Item.ListView Is Nothing Then Exit Sub
            If FocusedItem IsNot Nothing AndAlso (Not e.Item Is FocusedItem) Then
                ' While the button is down in MultiSelect mode, selecting a different item means a
                ' rectangle drag; with only one item selected, focus follows that item.
                If MultiSelect AndAlso lvMouseDown And e.IsSelected Then
                    '17.05.2007
                    If SelectCount = 1 Then
                        FocusedItem = e.Item
                    End If
                    MouseRectangleSelected = True
                    Exit Sub
                End If
            Else
                ' Restarts the wait at the keyboard delay plus 30 ms, so rapid arrow keys give
                ' only one click after the last step.
                lvClickDone = False
                xTimer_Keyb(KeybWaitTime + 30, 1)
                Timer_Keyb.Interval = 10
                Timer_Keyb.Enabled = True
            End If
        End If
    End Sub
#End Region

#Region "MouseDown / Focus"
    ''' <summary>
    ''' When True, focus changes no longer switch between the default and edit back colors.
    ''' </summary>
    Public Property DisableBackColorAutoSet() As Boolean
        Get
            Return BackColorDisabled
        End Get
        Set(ByVal value As Boolean)
            BackColorDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' Comparing OLE values means the back color is only assigned when it would actually change.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub lv_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.GotFocus
        If Not BackColorDisabled Then
            If System.Drawing.ColorTranslator.ToOle(BackColor) <> System.Drawing.ColorTranslator.ToOle(lvEditBackColor) Then Me.BackColor = lvEditBackColor
        End If
        ' Clears the mouse-down flag on focus; lv_MouseDown sets it again for a press that
        ' follows.
        lvMouseDown = False
        lvHasFocus = True

    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub lv_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.LostFocus
        If Not BackColorDisabled Then
            If System.Drawing.ColorTranslator.ToOle(BackColor) <> System.Drawing.ColorTranslator.ToOle(lvDefBackColor) Then Me.BackColor = lvDefBackColor
        End If
        lvHasFocus = False
    End Sub

    ''' <summary>
    ''' Converts the WinForms button and modifier state to VB6 masks, records state for click, drag
    ''' and shift tracking, and raises MouseDownX.
    ''' </summary>
    Private Sub lv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseDown
        Dim mButton As Integer
        Dim Shift As Integer

        If e.Button = Windows.Forms.MouseButtons.Left Then mButton = VBRUN.MouseButtonConstants.vbLeftButton
        If e.Button = Windows.Forms.MouseButtons.Right Then mButton = mButton Or VBRUN.MouseButtonConstants.vbRightButton
        If e.Button = Windows.Forms.MouseButtons.Middle Then mButton = mButton Or VBRUN.MouseButtonConstants.vbMiddleButton

        If My.Computer.Keyboard.ShiftKeyDown Then Shift = VBRUN.ShiftConstants.vbShiftMask
        If My.Computer.Keyboard.CtrlKeyDown Then Shift = Shift Or VBRUN.ShiftConstants.vbCtrlMask
        If My.Computer.Keyboard.AltKeyDown Then Shift = Shift Or VBRUN.ShiftConstants.vbAltMask


        ' True only for the right button without Shift, Ctrl or Alt; it makes lv_DoubleClick and
        ' the selection tracking ignore the press.
        lvRightButton = (mButton = VBRUN.MouseButtonConstants.vbRightButton) And (Shift = 0)

        lvMouseDown = True
        ' Kept for ShiftSelected, which reports whether Shift was held when the press began.
        lvShiftOnMouseDown = (Shift And VBRUN.ShiftConstants.vbShiftMask) = VBRUN.ShiftConstants.vbShiftMask
        MouseX = e.X
        MouseY = e.Y
        RaiseEvent MouseDownX(mButton, Shift, e.X, e.Y)
    End Sub

    Public Property AllowDrag() As Boolean
        Get
            Return lvAllowDrag
        End Get
        Set(ByVal value As Boolean)
            lvAllowDrag = value
        End Set
    End Property

    Public Property AllowDetectSubItem() As Boolean
        Get
            Return lvDetectSubItem
        End Get
        Set(ByVal value As Boolean)
            lvDetectSubItem = value
        End Set
    End Property

    Public Property AllowControlA() As Boolean
        Get
            Return lvControlAOk
        End Get
        Set(ByVal value As Boolean)
            lvControlAOk = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the edit color or gives focus on hover, and starts a drag once the left button has
    ''' moved more than 5 pixels from its press point.
    ''' </summary>
    Private Sub lv_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseMove
        ' Nothing is done when the control already shows the edit color.
        If System.Drawing.ColorTranslator.ToOle(BackColor) <> System.Drawing.ColorTranslator.ToOle(lvEditBackColor) Then
            If lvHasFocus Then
                Me.BackColor = lvEditBackColor
            ElseIf lvAutoFocus Then
                Try
                    Me.Focus()
                Catch ex As Exception

                End Try
            End If
        End If


        ' xStartDrag is asked only while DragAllowedEffects is -1, so one press asks at most once;
        ' any move without the left button resets it to -1 for the next press.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Check to see if we're trying to drag. 
            If (Math.Abs(MouseX - e.X) > 5) Or (Math.Abs(MouseY - e.Y) > 5) Then
                If AllowDrag And Me.AllowDrop Then
                    If (DragAllowedEffects = -1) Then
                        Dim DragIsOk As Boolean = False
                        RaiseEvent xStartDrag(DragIsOk)
                        If DragIsOk Then
                            DragAllowedEffects = DragDropEffects.Move
                            lv_OLEStartDrag()
                        Else
                            DragAllowedEffects = 0
                        End If
                    End If
                Else
                    DragAllowedEffects = 0
                    Exit Sub
                End If
            End If
        Else
            ' Opens the drag decision for the next left-button press.
            DragAllowedEffects = -1
        End If
    End Sub

    ''' <summary>
    ''' Packs the Names of the selected items into a file-drop list, raises a click and starts a
    ''' Move drag; the selected items are removed only when the drop reports Copy. Errors end it
    ''' quietly.
    ''' </summary>
    Private Sub lv_OLEStartDrag()
        If (DragAllowedEffects = 0) Or FocusedItem Is Nothing Then Exit Sub
        On Error GoTo 1
        If xData IsNot Nothing Then xData = Nothing
        xData = New DataObject()

        '--------------------------------

        Dim SourceData As New System.Collections.Specialized.StringCollection
        Dim i As Integer
        ' Item Names are used, so keyed items carry their keys through the drag.
        For i = 0 To SelectCount - 1
            SourceData.Add(SelectedItems(i).Name)
        Next
        xData.SetFileDropList(SourceData)
        '--------------------------------
        lv_ClickX()
        ' Anything other than a Copy result ends the drag with the items kept.
        If Not Me.DoDragDrop(xData, DragDropEffects.Move) = DragDropEffects.Copy Then Exit Sub
        RemoveSelectedItems()

0:      Exit Sub
1:      Resume 0
    End Sub

    ''' <summary>
    ''' Shows the Move effect only when Move is exactly the effect the source allows.
    ''' </summary>
    Private Sub lv_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyClass.DragOver
        If e.AllowedEffect = Windows.Forms.DragDropEffects.Move Then
            e.Effect = Windows.Forms.DragDropEffects.Move
        End If
    End Sub

    ''' <summary>
    ''' After a rectangle selection, one click is raised, but only if 200 ms have passed since the
    ''' last click, and it is flagged as a shift selection.
    ''' </summary>
    Private Sub lv_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseUp
        lvMouseDown = False
        If MouseRectangleSelected Then
            MouseRectangleSelected = False
            If xTimer_Click(0, 2) Then
                lvShiftOnMouseDown = True
                lv_ClickX()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Copies the selected rows to the clipboard as text: columns are joined by CRLF when
    ''' untereinander is True and by tab otherwise, and every row ends with CRLF. An empty selection
    ''' clears the clipboard.
    ''' </summary>
    Private Sub CopyItems(ByVal untereinander As Boolean)
        Dim lItem As ListViewItem
        Dim i, j As Integer
        Dim lCount As Integer = Count

        If lCount <> 0 Then
            Dim lSelCount As Integer = SelectCount
            If lSelCount = 0 Then
                Clipboard.Clear()
                Exit Sub
            End If


            Dim myCursor As Cursor = System.Windows.Forms.Cursor.Current

            Dim xSelectedItemsCount As Integer = Me.Columns.Count
            ' A capacity guess of 32 characters per cell for every selected row.
            Dim newLength As Integer = (lSelCount * (xSelectedItemsCount * 32))
            Dim xData As New System.Text.StringBuilder(newLength)
            ' Together with the pause armed below and the wait loop at the end, this keeps the
            ' busy cursor for at least 300 ms before the old cursor returns.
            System.Windows.Forms.Cursor.Current = Cursors.AppStarting
            '20110317
            xTimer_Pause(300, 1)
            Dim xTrenner As String
            If untereinander Then
                xTrenner = vbCrLf
            Else
                xTrenner = vbTab
            End If

            ' One selected row "a","b" copied with tabs gives "a", a tab, "b" and CRLF.
            If lSelCount = 1 Then
                lItem = SelectedItems.Item(0)
                For j = 0 To xSelectedItemsCount - 1
                    If j = 0 Then
                        xData.Append(lItem.Text)
                    Else
                        xData.Append(xTrenner & lItem.SubItems(j).Text)
                    End If
                Next
                xData.Append(vbCrLf)
                Clipboard.Clear()
                Clipboard.SetText(xData.ToString)
            Else

                ' A header row of the column captions is written only when every item is selected
                ' and there is more than one.
                If lSelCount = lCount Then
                    'This caption
                    For j = 0 To xSelectedItemsCount - 1
                        If j = 0 Then
                            xData.Append(Me.Columns(j).Text)
                        Else
                            xData.Append(xTrenner & Me.Columns(j).Text)
                        End If
                    Next

                    xData.Append(vbCrLf)
                End If


                Dim lvItems As New ListView.SelectedListViewItemCollection(Me)
                For i = 0 To lvItems.Count - 1
                    lItem = lvItems.Item(i)
                    For j = 0 To xSelectedItemsCount - 1
                        If j = 0 Then
                            xData.Append(lItem.Text)
                        Else
                            xData.Append(xTrenner & lItem.SubItems(j).Text)
                        End If
                    Next
                    xData.Append(vbCrLf)
                Next
                lvItems = Nothing
                Clipboard.Clear()
                Clipboard.SetText(xData.ToString)

            End If

            ' Pumps messages until 300 ms have passed since the pause was armed; the tick check
            ' also returns True if the tick count has wrapped.
            Do Until xTimer_Pause(0, 2)
                Application.DoEvents()
            Loop
            Cursor.Current = myCursor
        End If
    End Sub

    '--------------------------------------------------------------*
    Public Sub RemoveSelectedItems()
        ' remove all selected items
        If SelectCount <> 0 Then

            ' Removes the first selected item each time until the selection is empty, so the
            ' indices still to be removed never shift.
            While SelectCount <> 0
                Items.RemoveAt(SelectedItems(0).Index)
            End While

            '---------------
        End If
    End Sub
    '--------------------------------------------------------------*

    '--------------------------------------------------------------*
    Public Property DisplayFind() As Boolean
        Get
            Return lvDisplayFind
        End Get
        Set(ByVal value As Boolean)
            lvDisplayFind = value
        End Set
    End Property
    '--------------------------------------------------------------*

    '--------------------------------------------------------------*
    Private Sub FindInLv(ByVal FindNext As Boolean)
        ' Raises xStartFind once and remembers whether the handler loaded a find window; nothing
        ' is raised for an empty list or while a find is already running.
        Dim findlvF_loaded As Boolean

        If findF_Active Or Items.Count = 0 Then Exit Sub
        findF_Active = True

        RaiseEvent xStartFind(FindNext, findlvF_loaded)

        ' F3 passes this value back as FindNext, so F3 continues a search only after a successful
        ' find.
        FindNextIsOk = findlvF_loaded
        findF_Active = False
    End Sub


    ''' <summary>
    ''' Handles the built-in shortcuts: F3 finds, Ctrl+A selects all, Ctrl+F opens find, Ctrl+N
    ''' clears the selection, Ctrl+U copies one value per line and Ctrl+C or Ctrl+Insert copy
    ''' tab-separated. Nothing is done in VirtualMode.
    ''' </summary>
    Private Sub KeyCodeCheck(ByVal KeyCode As Integer, ByVal Ctrl As Boolean, ByVal Alt As Boolean, ByVal Shift As Boolean)
        ' A static flag per instance that ignores keys arriving while a shortcut is still being
        ' handled, for example during message pumping in CopyItems.
        Static ControlAActive As Boolean
        If Not VirtualMode Then   '20130507
            If Not ControlAActive Then
                ControlAActive = True
                If Not (Ctrl Or Alt Or Shift) Then
                    If KeyCode = System.Windows.Forms.Keys.F3 Then
                        If lvDisplayFind Then FindInLv(FindNextIsOk)
                    End If
                ElseIf Ctrl And Not (Alt Or Shift) Then
                    ' Ctrl+A selects all only in MultiSelect mode; when AllowControlA is False it
                    ' beeps instead.
                    If KeyCode = 65 Then
                        If MultiSelect Then
                            If lvControlAOk Then
                                SelectAll()
                                If Items.Count > 0 Then RaiseEvent ClickX()
                            Else
                                Beep()
                            End If

                        End If
                    ElseIf KeyCode = 70 Then
                        If lvDisplayFind Then FindInLv(False)
                    ElseIf KeyCode = 78 Then
                        UnSelectAll()
                        If Items.Count > 0 Then RaiseEvent ClickX()
                    ElseIf KeyCode = 85 Then
                        CopyItems(True)
                    ElseIf KeyCode = 45 Or KeyCode = 67 Then
                        CopyItems(False)
                    End If
                End If
                ControlAActive = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the search through a 10 ms timer, so it runs after the current event has finished;
    ''' calls made while a find is running are ignored.
    ''' </summary>
    Public Sub ShowFindWindow(ByVal SearchNext As Boolean)
        If Not findF_Active Then
            lvSearchNext = SearchNext
            Timer_Search.Interval = 10
            Timer_Search.Enabled = True
        End If
    End Sub
    '--------------------------------------------------------------*

    '--------------------------------------------------------------*
    Public Function FindItemTag(ByVal SearchedTag As String) As ListViewItem
        ' Linear search returning the first item whose Tag, read as a String, equals SearchedTag;
        ' VB string comparison treats a missing Tag as "".
        Dim i As Integer
        For i = 0 To Items.Count - 1
            If CType(Items.Item(i).Tag, String) = SearchedTag Then
                Return Items.Item(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' KeyDownX is raised before the built-in shortcuts are handled.
    ''' </summary>
    Private Sub lv_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyDown
        Dim Shift As Integer


        If e.Shift Then Shift = VBRUN.ShiftConstants.vbShiftMask
        If e.Control Then Shift = Shift Or VBRUN.ShiftConstants.vbCtrlMask
        If e.Alt Then Shift = Shift Or VBRUN.ShiftConstants.vbAltMask
        RaiseEvent KeyDownX(e.KeyCode, Shift)
        Me.KeyCodeCheck(e.KeyCode, e.Control, e.Alt, e.Shift)
    End Sub

    ''' <summary>
    ''' Enter acts as a click followed by a double click and is consumed; other keys go to KeyPressX
    ''' handlers, which can swallow them by setting 0.
    ''' </summary>
    Private Sub lv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyClass.KeyPress
        Dim KeyCode As Integer
        KeyCode = Asc(e.KeyChar)
        If KeyCode = System.Windows.Forms.Keys.Enter Then
            lv_DoubleClickX(True)
            e.Handled = True
        Else
            RaiseEvent KeyPressX(KeyCode)
            If KeyCode = 0 Then e.Handled = True
        End If
    End Sub
#End Region

#Region "Timers"
    ''' <summary>
    ''' Mode 1 arms a deadline msec from now; mode 2 returns True once it has passed, or when the
    ''' tick count is below the start after a wrap. Armed at 1000 with 200, a check at 1150 is False
    ''' and at 1200 True; other modes return False.
    ''' </summary>
    Private Function xTimer_Click(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static LvMouseDownTime As Integer
        Static LvMouseDownWaitTime As Integer
        Dim lTickCount As Integer
        Select Case mode
            Case 1
                LvMouseDownTime = GetTickCount
                LvMouseDownWaitTime = msec
            Case 2
                lTickCount = GetTickCount
                If LvMouseDownTime > lTickCount Or ((lTickCount - LvMouseDownTime) >= LvMouseDownWaitTime) Then
                    LvMouseDownWaitTime = 0
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' The same deadline pattern as xTimer_Click, with its own static state, used for the minimum
    ''' cursor time in CopyItems.
    ''' </summary>
    Private Function xTimer_Pause(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static LvPauseTime As Integer
        Static LvPauseWaitTime As Integer
        Dim lTickCount As Integer
        Select Case mode
            Case 1
                LvPauseTime = GetTickCount
                LvPauseWaitTime = msec
            Case 2
                lTickCount = GetTickCount
                If LvPauseTime > lTickCount Or ((lTickCount - LvPauseTime) >= LvPauseWaitTime) Then
                    LvPauseWaitTime = 0
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' The deadline for the delayed keyboard click, armed in lv_ItemSelectionChanged and checked by
    ''' Timer_Keyb_Tick.
    ''' </summary>
    Private Function xTimer_Keyb(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static LvKeybTime As Integer
        Static LvKeybWaitTime As Integer
        Dim lTickCount As Integer
        Select Case mode
            Case 1
                LvKeybTime = GetTickCount
                LvKeybWaitTime = msec
            Case 2
                lTickCount = GetTickCount
                If LvKeybTime > lTickCount Or ((lTickCount - LvKeybTime) >= LvKeybWaitTime) Then
                    LvKeybWaitTime = 0
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' After the deadline it stops polling and raises the click only if no click happened meanwhile
    ''' and the mouse is not pressed.
    ''' </summary>
    Private Sub Timer_Keyb_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Keyb.Tick
        If xTimer_Keyb(0, 2) Then
            Timer_Keyb.Enabled = False
            If Not (lvClickDone Or lvMouseDown) Then
                lv_ClickX()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The timer runs only once; the re-entry check is repeated because a find may have started
    ''' during the delay.
    ''' </summary>
    Private Sub Timer_Search_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Search.Tick
        Timer_Search.Enabled = False
        If findF_Active Then Exit Sub
        FindInLv(lvSearchNext)
    End Sub

    Private Sub Timer_Init_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Init.Tick
        Timer_Init.Enabled = False

        'Init ColumnHeader-Control
        Try
            ' If construction throws, ctrl_lv2_loaded stays False and the header tooltip handling
            ' in HandleMouseMove is skipped.
            lvColumnHeader = New ctrl_lv2(Me)
            ctrl_lv2_loaded = True
        Catch ex As Exception
        End Try

    End Sub

    Public ReadOnly Property Get_KeybWaitTime() As Integer
        Get
            Return KeybWaitTime
        End Get
    End Property

    ''' <summary>
    ''' The hover deadline; HandleMouseMove re-arms it with 300 ms on every move, so it passes only
    ''' after the mouse has rested.
    ''' </summary>
    Private Function xTimer_MouseMove(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static MouseMoveTimeStart As Integer
        Static MouseMoveTimeWait As Integer
        Dim lTickCount As Integer
        Select Case mode
            Case 1
                MouseMoveTimeStart = GetTickCount
                MouseMoveTimeWait = msec
            Case 2
                lTickCount = GetTickCount
                If MouseMoveTimeStart > lTickCount Or ((lTickCount - MouseMoveTimeStart) >= MouseMoveTimeWait) Then
                    MouseMoveTimeWait = 0
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function


    ''' <summary>
    ''' Stops polling once the hover deadline passes and then lays out the tooltip; exceptions are
    ''' ignored.
    ''' </summary>
    Private Sub ttMouseMoveTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ttMouseMoveTimer.Tick
        Try
            If Not xTimer_MouseMove(0, 2) Then Exit Sub
            ttMouseMoveTimer.Enabled = False
            HandleMouseMoveDone()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The display deadline of the tooltip; arming it with 0 makes the next check pass at once.
    ''' </summary>
    Private Function xTimer_Duration(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static Duration As Integer
        Static DurationWait As Integer
        Dim lTickCount As Integer
        Select Case mode
            Case 1
                Duration = GetTickCount
                DurationWait = msec
            Case 2
                lTickCount = GetTickCount
                If Duration > lTickCount Or ((lTickCount - Duration) >= DurationWait) Then
                    DurationWait = 0
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' After the display time the label is hidden and the tracked cell reset, so the same cell can
    ''' show its tooltip again after the next resting hover.
    ''' </summary>
    Private Sub ttDurationTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ttDurationTimer.Tick
        If Not xTimer_Duration(0, 2) Then Exit Sub
        ttDurationTimer.Enabled = False
        If lblToolTip.Visible Then
            lblToolTip.Visible = False
            ' The next mouse move is swallowed, so hiding the label does not schedule it again at
            ' once.
            IgnoreNextMove = True
            RowIndexBefore = -1
            ColumnIndexBefore = -1
        End If
    End Sub

#End Region

#Region "Click"
    ''' <summary>
    ''' The label covers the cell, so a click on it hides the label, ends its timeout and passes the
    ''' click to the list at the last cursor point. A synthetic mouse move follows 100 ms later.
    ''' </summary>
    Private Sub lblItemText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblToolTip.Click
        lblToolTip.Visible = False
        If ttDurationTimer.Enabled Then
            ttDurationTimer.Enabled = False
        End If
        xTimer_Duration(0, 1)
        ' The mouse move from Timer_WMMsg arrives after the synthetic click.
        Timer_WMMsg.Interval = 100
        Timer_WMMsg.Start() '20130304

        SendLButtonMessage()
    End Sub

    ''' <summary>
    ''' Sends a left button down and up at pt, with the current Shift and Ctrl state, and pumps
    ''' messages after each.
    ''' </summary>
    Private Sub SendLButtonMessage()
        Dim wParam As Integer = MK_LBUTTON  'allways left mouse button on ListView
        Dim lParam As Integer
        If My.Computer.Keyboard.ShiftKeyDown Then wParam = wParam Or MK_SHIFT
        If My.Computer.Keyboard.CtrlKeyDown Then wParam = wParam Or MK_CONTROL

        ' Packs x into the low word and y into the high word: point (30, 40) gives 30 + 40 × 65536
        ' = 2621470.
        lParam = pt.X
        lParam += (pt.Y * 65536)

        SendMessage0(Me.Handle.ToInt32, WM_LBUTTONDOWN, wParam, lParam)

        ' Clears only the left-button bit for the button-up message and keeps the Shift and Ctrl
        ' bits.
        wParam = wParam Xor MK_LBUTTON
        DoEvents()
        SendMessage0(Me.Handle.ToInt32, WM_LBUTTONUP, wParam, lParam)
        DoEvents()

    End Sub
#End Region

#Region "WMMsg"
    ''' <summary>
    ''' Sends one mouse move with no buttons pressed, near the point of the earlier synthetic click.
    ''' </summary>
    Private Sub Timer_WMMsg_Tick(sender As Object, e As System.EventArgs) Handles Timer_WMMsg.Tick   '20130304
        Timer_WMMsg.Enabled = False

        Dim wParam As Integer = 0
        Dim lParam As Integer
        lParam = pt.X
        lParam += (pt.Y * 65536)

        ' Adding 10 to the packed value moves x right by 10 pixels; for example x 30 becomes 40.
        SendMessage0(Me.Handle.ToInt32, WM_MOUSEMOVE, wParam, lParam + 10)

    End Sub

#End Region

#Region "Disable ctrl_lv2"
    ''' <summary>
    ''' Drops the ctrl_lv2 reference on every call; the timers and the cached Graphics are disposed
    ''' only when disposing is True.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If ctrl_lv2_loaded Then
            lvColumnHeader = Nothing
            ctrl_lv2_loaded = False
        End If

        If disposing Then
            Timer_Keyb.Dispose()
            Timer_Search.Dispose()
            Timer_Init.Dispose()
            Timer_WMMsg.Dispose()
            ttDurationTimer.Dispose()
            ttMouseMoveTimer.Dispose()
            If g IsNot Nothing Then
                g.Dispose()
                g = Nothing
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
